Imports System.Web.UI.WebControls
Imports System.IO

Public Class user_User_guest_Send
    Inherits MemberLoginPage


    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Reads the recipient, title and body from the posted form and the sender from the login
    ''' cookie. It checks that the recipient exists, saves up to three attachments, and then appends
    ''' one Asean_MemberMsg row holding all of them.
    ''' </summary>
    Protected Sub Submit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Submit.Click
        Dim userSelf As Object = AppConst.CookieUserID

        Dim userSend As Object = Request.Form("M_AcknowledgmentUserid")
        Dim userTitle As Object = Request.Form("M_Title")
        Dim userContent As Object = Request.Form("M_Info")

        ' An error message is shown when any of the recipient, title or body fields is missing
        ' from the post.
        If (AppFun.IsNull(userSend) OrElse AppFun.IsNull(userTitle) OrElse AppFun.IsNull(userContent)) Then AppFun.ShowErrorMessage("禁止非法提交数据！")

        ' The recipient must match an M_Userid in Asean_Member, so the lookup runs before any
        ' attachment is written to disk.
        CheckFrindUserid(userSend) ' 检查收件人账号

        ' Each filled upload slot adds "originalName:savedName|" and each empty slot adds "", so
        ' M_Encls is empty when nothing is attached.
        Dim userSrc As Object = (UploadFile(fileA, 1) & UploadFile(fileB, 2) & UploadFile(fileC, 3))

        ' The recordset is opened on the whole table with a dynamic cursor and pessimistic lock so
        ' that AddNew and Update can insert through it.
        Dim userRs As Object = DBMS.Execute("Asean_MemberMsg", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)

        ' Add Messsage
        With userRs
            .Addnew()
            .Fields("M_SendUserid").Value = userSelf
            .Fields("M_AcknowledgmentUserid").Value = userSend
            .Fields("M_Title").Value = userTitle
            .Fields("M_Info").Value = userContent
            .Fields("M_Encls").Value = userSrc
            .Update()
            .Close()
        End With
        userRs = Nothing

        AppFun.ShowAlertMessage("留言已成功发送给了 : " & userSend, "User_guest_company.aspx", True)
    End Sub

    ''' <summary>
    ''' Only these lowercase extensions survive on the saved file; anything else is stored with
    ''' ".bak".
    ''' </summary>
    Private Shared ReadOnly KeepExts As String() = {".jpg", ".jpeg", ".gif", ".png", ".bmp", ".txt", ".pdf", ".doc", ".docx", ".xls", ".xlsx", ".ppt", ".pptx", ".zip", ".rar"}

    Function UploadFile(ByVal upload As FileUpload, ByVal fileIdx As Integer) As Object
        ' An empty slot writes nothing and contributes an empty descriptor.
        If AppFun.IsNull(upload.FileName) Then Return ""

        Dim fileName As Object
        Dim saveDir = Me.Server.MapPath("Msg")
        If Not Directory.Exists(saveDir) Then Directory.CreateDirectory(saveDir)

        ' The 17-digit millisecond timestamp plus the slot number keeps the three slots of one
        ' submit from colliding. For example, a file in slot 2 becomes "<timestamp>2.bak".
        fileName = (DateTime.Now.ToString("yyyyMMddHHmmssfff") & fileIdx & ".bak")
        Dim upExt As String = Path.GetExtension(upload.FileName).ToLowerInvariant()
        ' ".PDF" is lowercased to ".pdf", found in KeepExts, and replaces ".bak"; ".exe" is not
        ' listed, so the file keeps ".bak".
        If Array.IndexOf(KeepExts, upExt) >= 0 Then fileName = Path.ChangeExtension(fileName, upExt)
        upload.SaveAs(Path.Combine(saveDir, fileName))

        Return (upload.FileName & ":" & fileName & "|")
    End Function


    Sub CheckFrindUserid(ByVal UserId As Object)
        'Check UserId
        Dim userIn As Object = DBMS.ExecScalar("Select count(id) From Asean_Member Where M_Userid='" & Replace(UserId, "'", "''") & "'")
        ' A count below 1 means no member has that id, and the error message is shown.
        If (userIn < 1) Then AppFun.ShowErrorMessage("对不起没有找到您您输入的收件人！|请检察您输入的收件人。|")
    End Sub

    ''' <summary>
    ''' Closes the DBMS connection used by the submit handler and the recipient lookup.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
