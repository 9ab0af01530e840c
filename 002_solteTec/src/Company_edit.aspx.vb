Imports System.Data.SqlClient
Imports System.Web
Imports ADODB
Public Class Admin_Company_edit
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Rs holds the company row that the page displays. WriteBigClass and WriteSmallClass read from
    ''' it, and Page_Loaded closes it.
    ''' </summary>
    Protected Rs As Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Company"
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Posted edits are saved before the row is loaded, so the display reflects them.
        If Request("send") <> "" Then modify()
        ' The id is coerced to a number, so a non-numeric value selects id 0.
        Rs = DBMS.Execute("select * from Asean_Company where id=" & CLng(Val(Request.QueryString("id"))), 1, 1)
    End Sub
    ''' <summary>
    ''' Writes the name of each broad class whose id is listed in C_ProductsBClas, followed by a
    ''' separator, or a not-found message when none match.
    ''' </summary>
    Protected Sub WriteBigClass()
        On Error Resume Next
        Dim RsBig
        ' Trimming the outer commas and rebuilding the list through ToIdList keeps the IN list
        ' numeric; ",3,,12," becomes "3,12".
        RsBig = DBMS.Execute("Select PBC_name From Asean_BigClass Where id IN (" & ToIdList(Rs.Fields("C_ProductsBClas").Value.Trim(",")) & ")", 1, 1)
        If Err.Number <> 0 Then AppFun.ShowErrorMessage("读取公司大类信息时出错！|请与管理员联系。|")
        If Not RsBig.Eof Then
            While Not RsBig.eof
                Response.Write(RsBig("PBC_name").Value & "、")
                RsBig.movenext()
            End While
        Else
            Response.Write("找不到相应大类")
        End If
        RsBig.Close()
        RsBig = Nothing
    End Sub
    ''' <summary>
    ''' Works like WriteBigClass but uses C_ProductsSClas, and writes nothing when no names match.
    ''' </summary>
    Protected Sub WriteSmallClass()
        On Error Resume Next
        Dim RsSmall
        RsSmall = DBMS.Execute("Select PSC_name From Asean_SmallClass Where id in (" & ToIdList(Rs.Fields("C_ProductsSClas").Value.Trim(",")) & ")", 1, 1)
        If Err.Number <> 0 Then AppFun.ShowErrorMessage("读取公司子栏目信息时出错！|请与管理员联系。|")
        While Not RsSmall.Eof
            Response.Write(RsSmall("PSC_name").Value & "、")
            RsSmall.MoveNext()
        End While
        RsSmall.Close()
        RsSmall = Nothing
    End Sub
    ''' <summary>
    ''' Drops blank parts and turns each remaining part into a number with Val, so "7a, x" gives
    ''' "7,0". An empty input yields an empty string.
    ''' </summary>
    Private Shared Function ToIdList(ByVal list As String) As String
        Dim ids As New System.Collections.Generic.List(Of String)
        For Each part As String In list.Split(","c)
            If part.Trim() <> "" Then ids.Add(CLng(Val(part)).ToString())
        Next
        Return String.Join(",", ids.ToArray())
    End Function
    Public Sub modify()
        Dim rsCompany
        ' Here the id goes in as a quoted string literal with quotes doubled, not as a number.
        rsCompany = DBMS.Execute("SELECT * from Asean_Company where id='" & Replace(Request("id"), "'", "''") & "'", 2, 2)
        ' Each listed column is overwritten with the posted form field of the same name.
        rsCompany("C_name").Value = Request.Form("C_name")
        rsCompany("C_cy").Value = Request.Form("C_cy")
        rsCompany("C_mode").Value = Request.Form("C_mode")
        rsCompany("C_PurveyProducts").Value = Request.Form("C_PurveyProducts")
        rsCompany("C_buyProducts").Value = Request.Form("C_buyProducts")
        rsCompany("C_PeopleCount").Value = Request.Form("C_PeopleCount")
        rsCompany("C_Turnover").Value = Request.Form("C_Turnover")
        rsCompany("C_ceo").Value = Request.Form("C_ceo")
        rsCompany("C_createTime").Value = Request.Form("C_createTime")
        rsCompany("C_Certificate").Value = Request.Form("C_Certificate")
        rsCompany("C_RegFund").Value = Request.Form("C_RegFund")
        rsCompany("C_Info").Value = Request.Form("C_Info")
        rsCompany("C_Userid").Value = Request.Form("C_Userid")
        rsCompany.update()
        rsCompany.close()
        rsCompany = Nothing
        ' The script steps back two history entries after showing the alert.
        AppFun.ShowAlertMessage("修改成功！", "history.go(-2)", True)

    End Sub
    ''' <summary>
    ''' Relies on Page_Load having already loaded Rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
