''' <summary>
''' Registers a new job-seeker member when the posted form field "send" is "isok". Page_Load hands
''' off to Add, which hashes the password with the user name and inserts a person row. Add then
''' writes a welcome message into the pmailbox table and shows an alert that sends the browser to
''' index.aspx. Page_Loaded closes the shared DBMS connection. Any other "send" value writes
''' nothing.
''' </summary>
Public Class jobs_Member
    Inherits ChannelPage
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Select Case Request.Form("send")
            Case "isok"
                Call Add()
        End Select
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''
    '添加普通会员
    ''''''''''''''''''''''''''''''''''''''''''
    Sub Add()
        Dim uname, pwd, Email, rs
        uname = Request.Form("uname")
        ' The user name is the second argument to MD5Encrypt, and the login page hashes the same
        ' way, so the same password hashes differently under different names.
        pwd = AppFun.MD5Encrypt(Request.Form("pwd"), uname)
        Email = Request.Form("email")

        '向Person表中增加信息
        rs = DBMS.Execute("select * from person where uname='" & Replace(uname, "'", "''") & "'", 3, 3)
        ' Any row returned means the user name is already registered.
        If Not rs.eof Then
            Call AppFun.ShowAlertMessage("用户名重复，请重新选择一个用户名！", "history.go(-1)", True)
        End If

        ' The new row is added through the recordset opened by the duplicate check, which was
        ' opened with 3, 3 rather than the 1, 1 used for read-only lists elsewhere.
        rs.Addnew()
        rs.Fields("uname").Value = uname
        rs.Fields("pwd").Value = pwd
        rs.Fields("email").Value = Email
        ' New members start with the default picture and a click count of zero.
        rs.Fields("pic").Value = "../images/nopic1.gif"
        rs.Fields("click").Value = 0
        rs.Fields("idate").Value = Date.Now
        rs.Update()
        rs.Close()
        rs = Nothing

        '发送一息给注册会员
        rs = DBMS.Execute("pmailbox", 2, 3)
        rs.addnew()
        ' The message is addressed by user name in reid, not by the numeric person id.
        rs.Fields("reid").Value = uname
        rs.Fields("senduid").Value = "sysop"
        rs.Fields("title").Value = "恭喜您注册成为" & AppConst.SiteName & "个人求职会员！"
        rs.Fields("sendname").Value = "系统管理员"
        rs.Fields("sdate").Value = Date.Now
        rs.Fields("mailtext").Value = "欢迎您注册" & AppConst.SiteName & "人才频道," & _
                                      "竭诚为广大服务是本站一贯宗旨，希望能在您的支持下，我们能做得更好。请尽快发布您的求职简历以完成您的注册!" & _
                                      "在您成功注册之后,您便能享受到本站完善的求职服务,目前主要功能有：" & _
                                      "<br>&nbsp;&nbsp;&nbsp;&nbsp;1、个人在线添加求职简历" & _
                                      "<br>&nbsp;&nbsp;&nbsp;&nbsp;2、个在线上传个人相片" & _
                                      "<br>&nbsp;&nbsp;&nbsp;&nbsp;3、首页显示最新新闻信息" & _
                                      "<br>&nbsp;&nbsp;&nbsp;&nbsp;4、首页显示最新招聘信息" & _
                                      "<br>&nbsp;&nbsp;&nbsp;&nbsp;5、首页显示最新求职信息" & _
                                      "<br>&nbsp;&nbsp;&nbsp;&nbsp;6、注册用户可在线发送求职/招聘意向邮件" & _
                                      "<br>&nbsp;&nbsp;&nbsp;&nbsp;7、个人/企业帐号注销" & _
                                      "<br>&nbsp;&nbsp;&nbsp;&nbsp;8、个业职位库" & _
                                      "<br>&nbsp;&nbsp;&nbsp;&nbsp;9、个人站内信箱可实现站内求职" & _
                                      "<br>&nbsp;最后祝您在本站找到合适的工作招到合适的工作!" & _
                                      "<br>&nbsp;<br>&nbsp;&nbsp;&nbsp;&nbsp;P.S.(此信为系统所发,请勿回复,谢谢!)"
        rs.update()
        rs.Close()
        rs = Nothing

        ' Runs only after both inserts have been saved and their recordsets closed.
        Call AppFun.ShowAlertMessage("提示：注册成功，请登录完善个人信息!", "index.aspx", True)
    End Sub

    Protected Sub Page_Loaded()
        'クローズ処理。
        DBMS.Close()
    End Sub
End Class
