''' <summary>
''' Handles the admin form posts for a three-level category tree: big classes in Asean_BigClass,
''' small classes in Asean_SmallClass linked by PSC_bigid, and third-level classes in
''' Asean_ThreeClass linked by SmallClassID. Page_Load picks one add, edit or delete routine from
''' the action query value. Each routine first writes the row through DBMS. It then stores or clears
''' a per-category template through TempletPage, keyed by a prefix plus the row id. Finally it
''' redirects with a message to the matching list page. PurviewLevel gives the base page the level
''' "System".
''' </summary>
Public Class Admin_Admin_Classaction    : Inherits AdminPurviewPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A missing or unknown action value falls to Case Else, so no database work happens and
        ' only the error message is shown.
        Select Case Request.QueryString("action")
            Case "B_edit"
                Call B_edit()
            Case "B_del"
                Call B_del()
            Case "B_add"
                Call B_add()
            Case "S_edit"
                Call S_edit()
            Case "S_del"
                Call S_del()
            Case "S_add"
                Call S_add()
            Case "Three_edit"
                Three_edit()
            Case "Three_del"
                Three_del()
            Case "Three_add"
                Three_add()
            Case Else
                AppFun.ShowErrorMessage("未指定操作类型！")
        End Select
    End Sub
    Sub B_edit()
        Dim PSC_name, PSC_reorder, ID, rs
        PSC_name = Request.Form("PBC_name")
        PSC_reorder = Request.Form("PBC_reorder")
        ' Request("id") checks the query string before the form, so the id may come from either.
        ' CInt throws on a missing or non-numeric id before any write, and it rounds fractions, so
        ' "3.6" becomes 4.
        ID = CInt(Request("id"))
        ' A dynamic, pessimistically locked cursor lets the fields be assigned and written back
        ' with Update. The fields are set on the current row with no EOF check, so the id must
        ' exist.
        rs = DBMS.Execute("select * from Asean_BigClass where id=" & ID, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        rs("PBC_name").Value = PSC_name
        rs("PBC_reorder").Value = PSC_reorder
        rs.Update()
        rs.Close()
        rs = Nothing
        ' The template is written even when PBC_templet is empty, unlike B_add, which skips empty
        ' values. For id 7 the key is "list.7".
        TempletPage.SetClassTemplet("list." & ID, Request.Form("PBC_templet"))
        AppFun.ShowAlertMessage("修改成功!", "Admin_Classlist.aspx", True)
    End Sub
    Sub B_del()
        Dim ID, rs, sql
        ID = CInt(Request.QueryString("id"))
        ' The big class row is deleted first, then every small class whose PSC_bigid equals the
        ' same id.
        sql = "delete from Asean_BigClass where id=" & ID
        DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        sql = "delete from Asean_SmallClass where PSC_bigid=" & ID
        DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' Nothing is passed as the template value for the "list." key of the removed id.
        TempletPage.SetClassTemplet("list." & ID, Nothing)
        AppFun.ShowAlertMessage("大类删除成功，点击返回!", "Admin_Classlist.aspx", True)
    End Sub
    Sub B_add()
        Dim rs
        ' The whole table is opened only to get an updatable cursor for AddNew. PBC_jifeng is not
        ' taken from the form and starts at 100.
        rs = DBMS.Execute("select * from Asean_BigClass", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        rs.AddNew()
        rs("PBC_name").Value = Request.Form("PBC_name")
        rs("PBC_reorder").Value = Request.Form("PBC_reorder")
        rs("PBC_jifeng").Value = 100
        rs.Update()
        If Not AppFun.IsNull(Request.Form("PBC_templet")) Then
            ' The new id is read from the still-open recordset after Update, which is why this
            ' runs before rs.Close. An empty template field leaves no template set.
            TempletPage.SetClassTemplet("list." & rs("id").Value, Request.Form("PBC_templet"))
        End If
        rs.Close()
        rs = Nothing
        AppFun.ShowAlertMessage("栏目添加成功!", "Admin_Classlist.aspx", True)
    End Sub
    Sub S_edit()
        Dim PSC_name, PSC_reorder, ID, rs, PSC_bigid
        PSC_name = Request.Form("PSC_name")
        ' PSC_bigid comes from the query string and only builds the return link to the same big
        ' class's list. The row's own PSC_bigid is not changed.
        PSC_bigid = CInt(Request.QueryString("PSC_bigid"))
        ID = CInt(Request("id"))
        rs = DBMS.Execute("select * from Asean_SmallClass where id=" & ID, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        rs("PSC_name").Value = PSC_name
        rs("PSC_reorder").Value = Request.Form("PSC_reorder")
        rs.Update()
        rs.Close()
        rs = Nothing
        ' This is written unconditionally, so an empty PSC_templet is passed as is under "sort."
        ' plus the small class id.
        TempletPage.SetClassTemplet("sort." & ID, Request.Form("PSC_templet"))
        AppFun.ShowAlertMessage("栏目修改成功!", "Admin_smallClasslist.aspx?id=" & PSC_bigid, True)
    End Sub
    Sub S_del()
        Dim ID, rs, PSC_bigid
        ID = CInt(Request.QueryString("id"))
        PSC_bigid = CInt(Request.QueryString("PSC_bigid"))
        DBMS.Execute("delete from Asean_SmallClass where id=" & ID, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        TempletPage.SetClassTemplet("sort." & ID, Nothing)
        AppFun.ShowAlertMessage("小类删除成功，点击返回!", "Admin_smallClasslist.aspx?id=" & PSC_bigid, True)
    End Sub
    Sub S_add()
        Dim PSC_bigid, rs
        ' The parent id is read from the form here, while S_edit and S_del read it from the query
        ' string. A non-numeric value makes CInt throw before any row is added.
        PSC_bigid = CInt(Request.Form("PSC_bigid"))
        rs = DBMS.Execute("select * from Asean_SmallClass", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        rs.AddNew()
        rs("PSC_name").Value = Request.Form("PSC_name")
        rs("PSC_bigid").Value = PSC_bigid
        rs("PSC_reorder").Value = Request.Form("PSC_reorder")
        rs("PSC_jifeng").Value = 100
        rs.Update()
        If Not AppFun.IsNull(Request.Form("PSC_templet")) Then
            ' As in B_add, the new id must be read before Close. For new id 12 the key is
            ' "sort.12".
            TempletPage.SetClassTemplet("sort." & rs("id").Value, Request.Form("PSC_templet"))
        End If
        rs.Close()
        rs = Nothing
        AppFun.ShowAlertMessage("栏目添加成功，点击返回!", "Admin_smallClasslist.aspx?id=" & PSC_bigid, True)
    End Sub
    Sub Three_add()
        Dim smallclassid, rs
        ' The parent small class id is stored on the new row and also builds the return URL, for
        ' example Admin_ThreeClasslist.aspx?id=5.
        smallclassid = CInt(Request.Form("SmallClassID"))
        rs = DBMS.Execute("select * from Asean_ThreeClass", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        rs.AddNew()
        rs("ClassName").Value = Request.Form("ClassName")
        rs("SmallClassID").Value = smallclassid
        rs("Numorder").Value = Request.Form("Numorder")
        rs.Update()
        ' Third-level classes carry two templates, "three." and "detail.". Each is set only when
        ' its form field is non-empty and is keyed by the new id.
        If Not AppFun.IsNull(Request.Form("three_templet")) Then
            TempletPage.SetClassTemplet("three." & rs("id").Value, Request.Form("three_templet"))
        End If
        If Not AppFun.IsNull(Request.Form("detail_templet")) Then
            TempletPage.SetClassTemplet("detail." & rs("id").Value, Request.Form("detail_templet"))
        End If
        rs.Close()
        rs = Nothing
        AppFun.ShowAlertMessage("三级子栏目栏目添加成功，点击返回!", "Admin_ThreeClasslist.aspx?id=" & smallclassid, True)
    End Sub
    Sub Three_del()
        Dim ID, rs, smallclassid
        ID = CInt(Request.QueryString("id"))
        smallclassid = CInt(Request.QueryString("SmallClassID"))
        ' After the row delete, both the "three." and "detail." keys of the removed id are passed
        ' Nothing.
        DBMS.Execute("delete from Asean_ThreeClass where id=" & ID, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        TempletPage.SetClassTemplet("three." & ID, Nothing)
        TempletPage.SetClassTemplet("detail." & ID, Nothing)
        AppFun.ShowAlertMessage("三级子栏目删除成功，点击返回!", "Admin_ThreeClasslist.aspx?id=" & smallclassid, True)
    End Sub
    Sub Three_edit()
        Dim PSC_name, PSC_reorder, ID, rs, PSC_bigid
        PSC_name = Request.Form("ClassName")
        ' SmallClassID from the query string only builds the return link; the row's parent is not
        ' changed.
        PSC_bigid = CInt(Request.QueryString("SmallClassID"))
        ID = CInt(Request("id"))
        rs = DBMS.Execute("select * from Asean_ThreeClass where id=" & ID, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        rs("ClassName").Value = PSC_name
        rs("NumOrder").Value = Request.Form("NumOrder")
        rs.Update()
        rs.Close()
        rs = Nothing
        ' Both templates are written even when their form fields are empty, unlike Three_add.
        TempletPage.SetClassTemplet("three." & ID, Request.Form("three_templet"))
        TempletPage.SetClassTemplet("detail." & ID, Request.Form("detail_templet"))
        AppFun.ShowAlertMessage("三级子栏目修改成功!", "Admin_ThreeClasslist.aspx?id=" & PSC_bigid, True)
    End Sub
    Protected Sub Page_Loaded()
        ' Closes the DBMS connection the action routines used.
        DBMS.Close()
    End Sub
End Class
