''' <summary>
''' Loads one Asean_Productscn product by id with its owner's name and email, and on action=up saves
''' the posted P_Unit and P_Unitb values. Setting P_Unit to 1 also credits the owner's Asean_jifeng
''' row with the C_publish_products config value, then the user returns to the passed or unpassed
''' list at the posted page.
''' </summary>
Public Class Admin_products_manage_set
    Inherits AdminPurviewPage

    Protected rs
    Protected stremail
    Protected strmname
    Protected strtitle
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Products"
        End Get
    End Property
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        rs = Execute("select id,P_Unit,P_unitb,P_name,p_userid from Asean_Productscn where id=" & CLng(Request("id")), 1, 1)
        strtitle = Left(rs("P_name").Value, 6)

        Dim action As Object
        action = Request("action")
        If action = "up" Then
            ' up reads its values from the posted form, including id, and not from the row loaded
            ' above.
            Call up()
        End If
        Dim rsemail

        rsemail = Execute("select M_name,M_email from Asean_Member where M_userid='" & rs("p_userid").Value & "'", 1, 1)

        stremail = rsemail("M_email").Value
        strmname = rsemail("M_name").Value
        rsemail.Close()

        rsemail = Nothing
    End Sub
    Sub up()
        Dim action, id1, Struserid, pages
        ' These locals shadow the page fields of the same names, so the values set here never
        ' reach the page's rs, strtitle, stremail or strmname.
        Dim strtitle, stremail, mname, p_unit, P_unitb, rs, Timess, Rsjf
        stremail = Request.Form("stremail")
        mname = Request.Form("strmname")
        strtitle = Request.Form("strtitle")
        pages = Request.Form("page")
        id1 = Request.Form("strid")
        Struserid = Request.Form("Struserid")

        p_unit = CLng(Request("P_Unit"))
        P_unitb = CLng(Request("P_Unitb"))
        rs = Execute("select p_unit,P_unitb,id,p_tjtime from Asean_Productscn where id=" & CLng(Request.Form("id")), 1, 2)
        rs("P_unit").Value = p_unit
        rs("P_unitb").Value = P_unitb
        rs("p_tjtime").Value = Now
        rs.update()
        rs.close()
        rs = Nothing


        Select Case p_unit
            Case 1

                Timess = DBMS.ExecScalar("select top 1 C_publish_products from Asean_config", 1, 1)
                Rsjf = Execute("select * from Asean_jifeng where D_userid='" & Replace(Struserid, "'", "''") & "'", 2, 3)
                ' A user with no Asean_jifeng row gets a new one with a hit count of 1.
                If Rsjf.eof Then
                    Rsjf.addnew()
                    Rsjf("D_userid").Value = Struserid
                    Rsjf("D_num").Value = C_Publish_Products
                    Rsjf("D_hits").Value = 1
                    Rsjf("D_endtime").Value = Now
                    Rsjf.update()
                Else
                    ' Example: D_num 10, D_hits 2 and a config value of 5 become 15 and 3.
                    Rsjf("D_num").Value = Rsjf("D_num").Value + Timess

                    Rsjf("D_hits").Value = Rsjf("D_hits").Value + 1

                    Rsjf("D_endtime").Value = Now
                    Rsjf.update()
                End If
                Rsjf.close()
                Rsjf = Nothing
        End Select
        ' Any P_Unit other than 1, such as 0 or 2, returns to the unpassed list.
        If p_unit = 1 Then
            action = "products_manage_passed.aspx"
        Else
            action = "products_manage_nopass.aspx"
        End If
        Call AppFun.ShowAlertMessage("设置成功！", action & "?page=" & pages, True)


    End Sub
    Protected Sub Page_Loaded()
        rs.close()
        rs = Nothing
        Close()
    End Sub

End Class
