Imports ADODB

Public Class user_user_favorite_info
    Inherits MemberLoginPage

    '声明变量
    Protected Rs   As Recordset
    ''' <summary>
    ''' Page_Load fills these per category: f_type is the category number, typeName is the label
    ''' used in alerts, and typeChannel names the channel (info, products or shopping).
    ''' </summary>
    Protected f_type,typeName,typeChannel

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Sql
        Dim RsSave 
        Dim Id
		
        ' IsNull is given 1 as the fallback, so a request without f_type lists business info
        ' favourites.
        f_type = IsNull(Request("f_type"),1)
        '取得所有信息
        Sql = ""
		' Categories 2 and 3 run the same product query against Asean_Productscn and differ only
		' in typeChannel. The left join keeps favourites whose target row no longer exists, with
		' empty name columns.
		Select Case f_type
			Case 1
                typeName = "商机"
                typeChannel="info"
				' F_id is selected twice: first the favourite's target id, then the favourite's
				' own ID aliased as F_id. Reading a column by that name is therefore ambiguous.
				Sql = "select Asean_favorite.F_id,Asean_favorite.ID as F_id,Asean_favorite.F_userid,Asean_info.I_title As P_name,Asean_info.id,Asean_info.I_userid As P_Userid from Asean_favorite left join Asean_info on(Asean_favorite.F_id=Asean_info.id) where Asean_favorite.F_type=1 and Asean_favorite.F_userid='" & Replace(CookieUserID, "'", "''") & "' order by Asean_favorite.id desc"
			Case 2
                typeName = "产品"
                typeChannel="products"
				Sql = "select Asean_favorite.F_id,Asean_favorite.ID as F_id,Asean_favorite.F_userid,Asean_Productscn.P_name,Asean_Productscn.id,Asean_Productscn.P_Userid from Asean_favorite left join Asean_Productscn on(Asean_favorite.F_id=Asean_Productscn.id) where Asean_favorite.F_type=" & f_type & " and Asean_favorite.F_userid='" & Replace(CookieUserID, "'", "''") & "' order by Asean_favorite.id desc"
			Case 3
                typeName = "产品"
                typeChannel="shopping"
				Sql = "select Asean_favorite.F_id,Asean_favorite.ID as F_id,Asean_favorite.F_userid,Asean_Productscn.P_name,Asean_Productscn.id,Asean_Productscn.P_Userid from Asean_favorite left join Asean_Productscn on(Asean_favorite.F_id=Asean_Productscn.id) where Asean_favorite.F_type=" & f_type & " and Asean_favorite.F_userid='" & Replace(CookieUserID, "'", "''") & "' order by Asean_favorite.id desc"
			Case Else
				Call ShowErrorMessage( "未知收藏类型！" & f_type)
		End Select

        '删除操作处理
        If Request("send") = "Del" Then
            ' A missing Id falls back to 0, which is treated as "no record": the page alerts and
            ' stops.
            Id = IsNull(Request.QueryString("Id"), 0)
            If Id = 0 Then
                Call ShowAlertMessage("找不到相应记录！", "user_favorite_info.aspx", True)
                Response.End()
            End If
            ' The F_userid condition limits the delete to the current member's rows, so another
            ' member's Id deletes nothing. Val turns the text into a number, for example "12abc"
            ' becomes 12.
            Call Execute("Delete From Asean_favorite Where Id=" & Val(Id) & " And F_userid='" & Replace(CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call ShowAlertMessage("记录已成功删除！")
        ElseIf Request("send") = "add" Then
            ' Add mode appends a favourite with the requested F_id, the current f_type and the
            ' user. It does not check for duplicates.
            RsSave = execute("select * from Asean_favorite", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
            '执行添加模式
            RsSave.addnew
                RsSave("F_id").Value=Request("F_id")
                RsSave("F_type").Value=f_type
                RsSave("F_userid").Value=CookieUserID
            RsSave.update
            call ShowAlertMessage(typeName & "收藏成功！")
            RsSave.close
            RsSave=nothing
        End IF

        '查询商务库信息
        Rs = Execute(Sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        Dim page:page = IsNull(Request("page"), 1)
        ' Paging uses SiteListnum rows per page, and the page number comes from the request with 1
        ' as the default. AbsolutePage is only set when rows exist, so an empty list is never
        ' positioned.
        Rs.PageSize = SiteListnum
        If Not Rs.Eof Then Rs.AbsolutePage = IsNull(Request("page"),1)
    End Sub

    '页面释放函数
    Protected Sub Page_Loaded()
        ' Rs is opened at the end of Page_Load, so this must run after Page_Load has completed.
        Rs.Close : Rs = Nothing
        Call DBMS.Close()
    End Sub
End Class
