Imports System.Text
Imports System.Security.Cryptography
Imports System.Web
Imports System.IO

Imports System.Web.Mail
Imports Microsoft.VisualBasic

Imports b2b.Accredit
Imports ADODB

Partial Public Class AppFun
    ''' <summary>
    ''' Writes gallery.xml into the member's flash folder, listing each of that member's products
    ''' flagged with P_mb_tj=1. The frame color comes from the member's company template. The file
    ''' is written only when at least one flagged product exists; otherwise the method just closes
    ''' the recordset.
    ''' </summary>
    Public Shared Sub CreateXML(ByVal userid)
        Dim objCompany, objRs, xmlContent, userBgColor
        userBgColor = "0xCCCCCC"

        ' Single quotes in userid are doubled so it stays inside its SQL string literal.
        objRs = DBMS.Execute("select P_pic,P_name,P_mb_tj,P_pattern,P_smallpic from Asean_Productscn where P_mb_tj=1 and P_userid='" & Replace(CStr(userid), "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If Not objRs.EOF Then
            objCompany = DBMS.Execute("select c_name,c_mb from Asean_Company where C_userid='" & Replace(CStr(userid), "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            ' If the member has no company row, userBgColor keeps its default of 0xCCCCCC.
            If Not objCompany.EOF Then
                Dim userTitle = objCompany("C_name").Value
                Dim userType = objCompany("C_mb").Value
                ' The company's C_mb value "page1" to "page10" picks the frameColor. Any other
                ' value leaves the default in place.
                Select Case userType
                    Case "page1"
                        userBgColor = "0x8CB809"
                    Case "page2"
                        userBgColor = "0xDC49F1"
                    Case "page3"
                        userBgColor = "0x0074BC"
                    Case "page4"
                        userBgColor = "0x01BDBE" '绿色
                    Case "page5"
                        userBgColor = "0xBBBD00"
                    Case "page6"
                        userBgColor = "0x97B2D6"
                    Case "page7"
                        userBgColor = "0xEAFC6A"
                    Case "page8"
                        userBgColor = "0x3A92EB"
                    Case "page9"
                        userBgColor = "0xF3E14F"
                    Case "page10"
                        userBgColor = "0xF38FF1"
                End Select
            End If
            objCompany.Close()
            objCompany = Nothing

            Dim aa_path
            ' MapPath resolves "../" against the current request's path, so this needs an active
            ' HttpContext and gives a folder that depends on the calling page's location.
            aa_path = System.Web.HttpContext.Current.Server.MapPath("../" & AppConst.MemberPath & "/" & userid & "/flash/")

            xmlContent = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbNewLine
            ' Each filename below is joined by the viewer to imagePath for the full image and to
            ' thumbPath for the thumbnail, so both upload folders must hold a file of the same
            ' name.
            xmlContent = xmlContent & "<simpleviewergallery maxImageWidth=""480"" maxImageHeight=""480"" textColor=""0x000000"" frameColor=""" & userBgColor & """ frameWidth=""4"" stagePadding=""30"" navPadding=""10"" thumbnailColumns=""4"" thumbnailRows=""2"" navPosition=""right"" vAlign=""center""" & _
            " hAlign=""center"" title=""产品展厅"" enableRightClickOpen=""true"" backgroundImagePath="""" imagePath=""" & AppConst.SiteUrl & "/upload/info/"" thumbPath=""" & AppConst.SiteUrl & "/upload/info/small/"">" & vbNewLine

            Dim pic
            While Not objRs.eof
                pic = IsNull(objRs("p_pic").Value, "")
                xmlContent &= vbTab & "<image>" & vbNewLine
                ' SecurityElement.Escape replaces <, >, &, " and ' with XML entities, so picture
                ' names and captions cannot break the document.
                xmlContent &= vbTab & vbTab & "<filename>" & System.Security.SecurityElement.Escape(CStr(pic)) & "</filename>" & vbNewLine
                xmlContent &= vbTab & vbTab & "<caption>" & System.Security.SecurityElement.Escape(Trim(objRs("p_pattern").Value)) & "</caption>" & vbNewLine
                xmlContent &= vbTab & "</image>" & vbNewLine
                objRs.MoveNext()
            End While
            xmlContent &= "</simpleviewergallery>" & vbNewLine

            ' WriteAllText replaces any existing gallery.xml. It throws if the flash folder does
            ' not exist.
            System.IO.File.WriteAllText(aa_path & "\gallery" & ".xml", xmlContent, System.Text.Encoding.UTF8)
        End If
        objRs.Close()
        objRs = Nothing
    End Sub

    ''' <summary>
    ''' Builds one option per friend of userid, falling back to the cookie user when userid is not
    ''' given. Each option's value is the friend's M_Userid and its text is "name(userid)".
    ''' </summary>
    Public Shared Function GetFriendOptions(Optional ByVal userid As String = Nothing) As Object
        userid = IsNull(userid, AppConst.CookieUserID)
        Dim result
        Dim objRs = DBMS.Execute("Select M_name,M_Userid from Asean_MemberFriend Left Join Asean_Member On(F_Userid=M_Userid) Where F_Myuserid='" & Replace(userid, "'", "''") & "' Order By F_Userid desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        result = ""
        While Not objRs.Eof
            ' Only the name is HTML-encoded. The user id is written into the value attribute and
            ' the text as it comes from the database.
            result &= "<option value=""" & objRs("M_Userid").Value & """>" & HttpUtility.HtmlEncode(IsNull(objRs("M_Name").Value, "")) & "(" & objRs("M_Userid").Value & ")</option>" & vbNewLine
            objRs.MoveNext()
        End While
        objRs.Close()
        objRs = Nothing
        Return result
    End Function

    Public Shared Function GetCompanyInfo(Optional ByVal column As String = "C_name", Optional ByVal userid As String = Nothing) As Object
        ' column is placed into the SQL unchanged, so it must be a valid column expression for
        ' Asean_Company. ExecScalar returns the single value from the first row.
        Return DBMS.ExecScalar("select " & column & " from Asean_Company where C_userid='" & Replace(IsNull(userid, AppConst.CookieUserID), "'", "''") & "'")
    End Function

    Public Shared Function GetChannelBigClassOptions(ByVal channelType As String, ByVal channelId As Integer) As String
        Dim result = ""
        Dim objRs
        ' Only article channels filter by channelId. Other types list every big class and ignore
        ' channelId. The table name is assembled from the type, so "article" reads
        ' Asean_articlebigclass.
        If channelType = "article" Then
            objRs = DBMS.Execute("Select * from Asean_" & channelType & "bigclass where Channelid=" & channelId & " order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Else
            objRs = DBMS.Execute("Select * from Asean_" & channelType & "bigclass order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        End If
        While Not objRs.eof
            result &= "<option value=""" & objRs("id").Value & """>" & objRs("ClassName").Value & "</option>" & vbNewLine
            objRs.movenext()
        End While
        objRs.Close()
        objRs = Nothing
        Return result
    End Function

    Public Shared Function GetChannelSmallClassArray(ByVal channelType As String, ByVal channelId As Integer, Optional ByVal arrayName As String = "selectclass") As String
        Dim result = ""
        Dim objRs
        If channelType = "article" Then
            objRs = DBMS.Execute("Select * from Asean_" & channelType & "smlclass where Channelid=" & channelId & " order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Else
            objRs = DBMS.Execute("Select * from Asean_" & channelType & "smlclass order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        End If
        Dim i = 0
        While Not objRs.EOF
            ' Emits one JavaScript statement per small class, for example selectclass[0]=new
            ' Array("3","Name","17"). The index starts at 0 and rises by one per row, in
            ' id-descending order.
            result &= arrayName & "[" & i & "]=new Array(""" & objRs("Bigclassid").Value & """,""" & objRs("Smallname").Value & """,""" & objRs("id").Value & """);" & vbNewLine
            objRs.movenext()
            i += 1
        End While
        objRs.Close()
        objRs = Nothing
        Return result
    End Function

    Public Shared Function GetBigClassOptions(Optional ByVal selectedClass As Integer = -1) As String
        Dim result As String = ""
        Dim objRs
        objRs = DBMS.Execute("Select * from Asean_BigClass order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        While Not objRs.eof
            ' The selected attribute goes only on the option whose id equals selectedClass. The
            ' default of -1 matches no id unless an id of -1 exists.
            result = result & vbNewLine & "<option value=""" & objRs("id").Value & """ " & IIf(objRs("id").Value = selectedClass, "selected", "") & ">" & objRs("PBC_name").Value & "</option>"
            objRs.movenext()
        End While
        objRs.close()
        objRs = Nothing
        Return result
    End Function

End Class
