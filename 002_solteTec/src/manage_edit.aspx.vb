Imports System.Web.UI.HtmlControls
Public Class Admin_Member_manage_edit
    Inherits AdminPurviewPage

    ''' <summary>
    ''' usertype holds the request's usertype value. rsmember is the member-plus-company recordset
    ''' opened in Page_Load, read by GetCompanyBigClass and GetCompanySmallClass, and closed in
    ''' Page_Loaded.
    ''' </summary>
    Protected usertype, rsmember As Object
    ''' <summary>
    ''' Returned to the AdminPurviewPage base as this page's purview level.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Member"
        End Get
    End Property

    ''' <summary>
    ''' When a send value is present, the edit is saved before the record is loaded, so the loaded
    ''' row already shows the submitted changes.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        usertype = Request("usertype")
        If Not IsNull(Request("send")) Then reg()
        ' Val turns the id into a number, and a missing or non-numeric id gives 0. Because of the
        ' left join, a member without a company row still gives one row, with its company columns
        ' Null.
        Dim sqlmember As Object = "select * from Asean_Member left join Asean_Company on (Asean_Member.M_Userid=Asean_Company.C_Userid) where Asean_Member.id=" & Val(Request("id"))
        rsmember = Execute(sqlmember, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    ''' <summary>
    ''' Releases the recordset opened in Page_Load and then calls Close. rsmember must not be read
    ''' after this.
    ''' </summary>
    Protected Sub Page_Loaded()
        rsmember.Close()
        rsmember = Nothing
        Close()
    End Sub

    ''' <summary>
    ''' Writes the posted fields to the member row and then to the company row for the submitted
    ''' user id. It may then copy a site template into the member's folder, and it ends with a
    ''' success alert that points back to the return URL.
    ''' </summary>
    Sub reg()
        Dim M_Userid
        Dim rsmember, M_SendToMe
        Dim M_Password, M_Question, M_Name, M_Email, M_Tel, M_Key
        Dim M_Adder, M_Fax, M_Combined, M_Url
        Dim C_Name, C_Cy, C_Mode, C_PurveyProducts, C_BuyProducts
        Dim C_PeopleCount, C_Turnover, C_CEO, C_CreateTimeY, C_CreateTimeM, C_CreateTimeD, C_CreateTime
        Dim C_Certificate, C_RegFund, C_Url, C_Unit, C_logo, C_Info, C_Userid
        Dim C_webtitle, C_webkeyword, C_webdescription, C_mb
        M_Userid = Request.Form("M_Userid")
        M_Password = Request.Form("M_Password")
        M_Question = Request.Form("M_Question")
        M_Key = Request.Form("M_Key")
        M_Name = Request.Form("M_Name")
        M_Email = Request.Form("M_Email")
        M_Tel = Request.Form("M_Tel")
        M_Adder = Request.Form("M_Adder")
        Dim M_Zipcode = Request.Form("M_Zipcode")
        M_Fax = Request.Form("M_Fax")
        M_Combined = Request.Form("M_Combined")
        M_Url = Request.Form("M_Url")
        M_SendToMe = Request.Form("M_SendToMe")
        ' Any non-empty value is stored as 1. An empty value stays the empty string.
        If M_SendToMe <> "" Then M_SendToMe = 1
        rsmember = Execute("SELECT * from Asean_Member where M_userid='" & Replace(M_Userid, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The stored value is kept as it is when the posted password equals it. A different,
        ' non-null value is hashed with MD5Encrypt, keyed by the user id.
        If M_Password <> rsmember("M_Password").Value And Not IsNull(M_Password) Then M_Password = MD5Encrypt(M_Password, M_Userid)
        rsmember("M_Password").Value = M_Password
        rsmember("M_Question").Value = M_Question
        rsmember("M_Key").Value = M_Key
        rsmember("M_Name").Value = M_Name
        rsmember("M_Email").Value = M_Email
        rsmember("M_Tel").Value = M_Tel
        rsmember("M_Adder").Value = M_Adder
        rsmember("M_Zipcode").Value = M_Zipcode
        rsmember("M_Fax").Value = M_Fax
        rsmember("M_Combined").Value = M_Combined
        rsmember("M_SendToMe").Value = M_SendToMe
        ' Update commits the member row before the variable is closed and reused for the company
        ' row.
        rsmember.update()
        rsmember.close()
        rsmember = Nothing
        C_mb = Request.Form("C_mb")
        ' An empty template choice defaults to page1, which is also the folder name used under
        ' Sitemb below.
        If C_mb = "" Then C_mb = "page1"
        Dim Strpower = Request.Form("Strpower")
        C_Name = Request.Form("C_Name")
        C_Cy = Request.Form("C_Cy")
        C_Mode = Request.Form("C_Mode")
        C_PurveyProducts = Request.Form("C_PurveyProducts")
        C_BuyProducts = Request.Form("C_BuyProducts")
        C_PeopleCount = Request.Form("C_PeopleCount")
        C_Turnover = Request.Form("C_Turnover")
        C_CEO = Request.Form("C_CEO")
        C_CreateTimeY = Request.Form("C_CreateTimeY")
        C_CreateTimeM = Request.Form("C_CreateTimeM")
        C_CreateTimeD = Request.Form("C_CreateTimeD")
        ' Example: year 2005, month 3 and day 9 give "2005-3-9".
        C_CreateTime = C_CreateTimeY & "-" & C_CreateTimeM & "-" & C_CreateTimeD
        C_Certificate = Request.Form("C_Certificate")
        C_RegFund = Request.Form("C_RegFund")
        C_Url = Request.Form("C_Url")
        C_Unit = Request.Form("C_unit")
        C_logo = Request.Form("C_logo")
        C_Info = Request.Form("C_Info")
        C_Userid = Request.Form("C_Userid")
        C_webtitle = Request.Form("C_webtitle")
        C_webkeyword = Request.Form("C_webkeyword")
        C_webdescription = Request.Form("C_webdescription")
        ' The company row is found by the request's M_userid, which can come from the form or the
        ' query string, not by C_Userid.
        rsmember = Execute("SELECT * from Asean_Company where C_userid='" & Replace(Request("M_userid"), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsmember("C_Name").Value = C_Name
        rsmember("C_Cy").Value = C_Cy
        rsmember("C_mb").Value = C_mb
        rsmember("C_Mode").Value = C_Mode
        ' Full-width commas become ASCII commas, so "A，B" is stored as "A,B".
        rsmember("C_PurveyProducts").Value = Replace(C_PurveyProducts, "，", ",")
        rsmember("C_BuyProducts").Value = Replace(C_BuyProducts, "，", ",")
        rsmember("C_PeopleCount").Value = C_PeopleCount
        rsmember("C_Turnover").Value = C_Turnover
        rsmember("C_CEO").Value = C_CEO
        rsmember("C_Certificate").Value = C_Certificate
        rsmember("C_RegFund").Value = C_RegFund
        rsmember("C_Url").Value = C_Url
        rsmember("C_Unit").Value = C_Unit
        rsmember("C_logo").Value = C_logo
        rsmember("C_Info").Value = C_Info
        rsmember("C_webtitle").Value = C_webtitle
        rsmember("C_webkeyword").Value = C_webkeyword
        rsmember("C_webdescription").Value = C_webdescription
        rsmember.update()
        rsmember.close()
        rsmember = Nothing
        ' Only a power value of 11 or 6 rebuilds the member site. The chosen template folder is
        ' copied into the member's folder, and then the member index and product XML are
        ' generated.
        If Strpower = 11 Or Strpower = 6 Then
            Dim strSitemb = Server.MapPath("../Sitemb/" & C_mb & "/")
            Dim strmember = Server.MapPath("../" & MemberPath & "/" & M_Userid & "/")
            ' Each mapped path must lie strictly inside its base folder. A C_mb or user id that
            ' resolves outside its base shows an error and skips the copy.
            If Not (IsInFolder(strSitemb, Server.MapPath("../Sitemb/")) AndAlso IsInFolder(strmember, Server.MapPath("../" & MemberPath & "/"))) Then
                ShowErrorMessage("模板或会员目录无效！|")
                Exit Sub
            End If
            Call CopyFolder(strSitemb, strmember)
            Call CreateMemberIndex(M_Userid)

            Call CreateMemberProductXML(M_Userid)
        End If
        ' Example: Strurl x with usertype 1 and page 3 gives x?usertype=1&page=3.
        Dim Returnurl = Request.Form("Strurl") & "?usertype=" & Request("usertype") & "&page=" & Request("page")
        ShowAlertMessage("修改成功", Returnurl, True)
    End Sub
    ''' <summary>
    ''' Both paths are normalised with GetFullPath and given exactly one trailing separator. With
    ''' base C:\s\Sitemb\, C:\s\Sitemb\page1\ passes, C:\s\Sitemb2\ fails the prefix test, and
    ''' C:\s\Sitemb\..\x\ becomes C:\s\x\ and fails. The length test rejects the base itself. Case
    ''' is ignored.
    ''' </summary>
    Private Function IsInFolder(ByVal folder As String, ByVal baseFolder As String) As Boolean
        Dim sep As String = System.IO.Path.DirectorySeparatorChar.ToString()
        Dim fullBase As String = System.IO.Path.GetFullPath(baseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar) & sep
        Dim fullFolder As String = System.IO.Path.GetFullPath(folder).TrimEnd(System.IO.Path.DirectorySeparatorChar) & sep
        Return fullFolder.Length > fullBase.Length AndAlso fullFolder.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Writes the big-class names for the loaded company, each followed by "、", using the id list
    ''' in C_ProductsBClas.
    ''' </summary>
    Protected Sub GetCompanyBigClass()
        Dim Productsstr, ProductsID, ProductsName
        Productsstr = rsmember("C_ProductsBClas").Value
        If Not IsNull(Productsstr) Then
            ' Drops the last and then the first character of the stored list, so ",3,7," becomes
            ' "3,7" for the IN clause.
            ProductsID = Trim(Left(Productsstr, Len(Productsstr) - 1))
            ProductsID = Right(ProductsID, Len(ProductsID) - 1)
            Dim rsproducts
            ' After a failed query an error message is shown, the error is cleared, and execution
            ' goes on to the Eof check.
            On Error Resume Next
            rsproducts = Execute("Select PBC_name From Asean_BigClass Where id IN (" & ProductsID & ")", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            If Err.Number <> 0 Then
                ShowErrorMessage("读取公司大类信息时出错！|请与管理员联系。|")
                Err.Clear()
            End If
            ' The last name also gets a trailing "、". When no rows match, a not-found message is
            ' written instead.
            If Not rsproducts.Eof Then
                Do While Not rsproducts.eof
                    Response.Write(rsproducts("PBC_name").Value & "、")
                    rsproducts.movenext()
                Loop
            Else
                Response.Write("找不到相应大类")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same steps as GetCompanyBigClass, but it reads C_ProductsSClas and takes names from
    ''' Asean_SmallClass.
    ''' </summary>
    Protected Sub GetCompanySmallClass()
        Dim Productsstr, ProductsID, ProductsName
        Productsstr = rsmember("C_ProductsSClas").Value
        If Not IsNull(Productsstr) Then
            ProductsID = Trim(Left(Productsstr, Len(Productsstr) - 1))
            ProductsID = Right(ProductsID, Len(ProductsID) - 1)
            Dim rsproducts
            On Error Resume Next
            rsproducts = Execute("Select PSC_name From Asean_SmallClass Where id IN (" & ProductsID & ")", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            If Err.Number <> 0 Then
                ShowErrorMessage("读取公司子类信息时出错！|请与管理员联系。|")
                Err.Clear()
            End If
            If Not rsproducts.Eof Then
                Do While Not rsproducts.eof
                    Response.Write(rsproducts("PSC_name").Value & "、")
                    rsproducts.movenext()
                Loop
            Else
                Response.Write("找不到相应子类")
            End If
        End If
    End Sub
End Class
