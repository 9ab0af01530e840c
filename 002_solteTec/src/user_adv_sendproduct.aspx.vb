Imports solteTec.DBMS

Public Class user_user_adv_sendproduct : Inherits MemberLoginPage
    ''' <summary>
    ''' Jrs holds the point prices (products_tj, products_hot); it is read on every load and closed
    ''' in Page_Loaded.
    ''' </summary>
    Protected Jrs
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Jrs = Execute("select products_tj,products_hot from Asean_jifengset", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If Request("action") = "add" Then
            Dim Rs, produts,unitb,sort,intnum
            ' p_unitb picks the ad type, 1 for a recommended product and 3 for a hot product; a
            ' missing value becomes 0 and is rejected below.
            unitb = IsNull(Request("p_unitb"), 0)
            ' Rs is the user's points row, opened with a pessimistic lock so that D_num can be
            ' lowered and written back at the end.
            Rs = Execute("select * from Asean_jifeng where D_userid='" & Replace(CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            produts = Execute("select * from Asean_Productscn where id=" & Val(IsNull(Request("productsid"), 0)) & " and p_userid='" & Replace(CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
            If produts.eof = True Then
               Response.Write("<script language=""javascript"">alert('对不起，该产品找不到或可能被删除！');history.go(-1)</script>")
               Response.End()
            End If
            ' intnum counts products from every user that already carry the chosen p_unitb.
            intnum=ExecScalar("select count(1) as unit from Asean_Productscn where p_unitb="&Val(unitb))
            If unitb=1 Then
               If Rs("D_num").Value <Jrs("products_tj").Value Then
                  Response.Write("<script language=""javascript"">alert('对不起，您的积分点不够！');history.go(-1)</script>")
                  Response.End()
               End If
               ' With 14 recommended products the request still passes and makes a 15th; at 15 it
               ' is refused.
               If intnum>14 then
                  Response.Write("<script language=""javascript"">alert('对不起，推荐产品已全部出售！');history.go(-1)</script>")
                  Response.End()
               End If
            Elseif unitb=3 Then
                  If Rs("D_num").Value <Jrs("products_hot").Value Then
                     Response.Write("<script language=""javascript"">alert('对不起，您的积分点不够！');history.go(-1)</script>")
                     Response.End()
                  End If
                  sort=ExecScalar("select count(id) from Asean_Productscn where p_unitb=3 and p_SmallClassId="&produts("p_SmallClassId").Value)
                  ' A hot slot is refused only when more than 5 hot products exist overall and
                  ' more than 5 share this small class; intnum=8 and sort=3 still pass.
                  If intnum>5 Then
                     If sort>5 Then
                        Response.Write("<script language=""javascript"">alert('对不起，热门产品推荐已全部出售！');history.go(-1)</script>")
                        Response.End()
                     End If
                  End If
            Else
                  Response.Write("<script language=""javascript"">alert('对不起，请选择广告类型！');history.go(-1)</script>")
                  Response.End()
            End If
            ' The product takes the ad type, p_tjunit resets to 0, p_tjtime gets the current time
            ' and p_dqtime is copied unchanged from the request.
            produts("p_unitb").Value=unitb
            produts("p_tjunit").Value=0
            produts("p_tjtime").Value=Now()
            produts("p_dqtime").Value=Request("p_dqtime")
            produts.update
            produts.Close()
            produts = Nothing
            Response.Write("<script language=""javascript"">alert('提交成功，我们的工作人员会在一个工作日为您审核！');location.href='user_adv_sendproduct.aspx'</script>")
            ' Points are taken after the product is saved and the success script is written:
            ' products_hot for type 3, otherwise products_tj.
            If unitb=3 Then
                Rs("D_num").Value = Rs("D_num").Value-Jrs("products_hot").Value
            Else
                Rs("D_num").Value = Rs("D_num").Value-Jrs("products_tj").Value
            End If
            Rs.update 
            Rs.Close()
            Rs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes one option per product of the user whose p_unitb is still 0 and that has p_unit=1 and
    ''' p_safe=0.
    ''' </summary>
    Protected Sub WriteProductOptions()
        Dim Rs
        Rs = Execute("select id,P_name from Asean_Productscn where p_userid='" & Replace(CookieUserID, "'", "''") & "' and p_unitb=0 and p_unit=1 and p_safe=0", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Do While Rs.eof = False
            Response.Write("<option value="""& Rs("Id").Value &""">" & Rs("P_name").Value & "</option>")
            Rs.movenext
        Loop
        Rs.close
        Rs = Nothing
    End Sub

    Protected Sub Page_Loaded()
        Jrs.Close()
        Jrs = Nothing
        DBMS.Close()
    End Sub
End Class
