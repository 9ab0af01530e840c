Imports System
Imports System.Web
Imports ADODB
Imports b2b.el

Partial Public Class AppFun

	''' <summary>
	''' Lists up to rowCount of the newest companies whose member level M_Habitus is at least
	''' memberType. Because the WHERE clause tests a member column, companies with no member row are
	''' dropped despite the left join.
	''' </summary>
	<PageTagAttribute("根据会员级别创建供应商企业列表", "company")> _
	Public Shared Function CreateCompanyType(Optional ByVal rowCount As Integer = 20, Optional ByVal memberType As Integer = 6, Optional ByVal textLength As Integer = 18, Optional ByVal TableCss As String = "", Optional ByVal TdCss As String = "") As String
		Dim companyRs, javaStr
		javaStr = ""
		' The trailing 1, 1 are the ADODB values adOpenKeyset and adLockReadOnly, as named in the
		' other calls.
		companyRs = DBMS.Execute("select top " & rowCount & " Asean_Member.M_Habitus,Asean_Company.C_name,Asean_Company.C_info,Asean_Company.C_userid,Asean_Company.id,Asean_Company.C_mb from Asean_Company left join Asean_Member on(Asean_Company.C_userid=Asean_Member.M_userid) Where Asean_Member.M_Habitus>=" & memberType & " order by Asean_Company.id desc", 1, 1)
		javaStr = javaStr & "<table width=""100%""  border=""0"" cellpadding=""1"" cellspacing=""1"" class=" & TableCss & ">"

		Do While Not companyRs.eof
			javaStr = javaStr & "<tr><td Class=" & TdCss & ">·"
			javaStr = javaStr & GetCompanyHyperlink(companyRs("M_Habitus").Value, companyRs("id").Value, companyRs("C_userid").Value, companyRs("C_name").Value, textLength, False)
			javaStr = javaStr & "</td></tr>"
			companyRs.movenext()
		Loop
		javaStr = javaStr & "</table>"
		companyRs.close()
		companyRs = nothing
		return javaStr
	End Function


	''' <summary>
	''' Builds a grid of up to bigclassnum big classes, columnNum cells per row. Each cell shows the
	''' class link and its company count, and optionally up to smallclassnum small-class links.
	''' </summary>
	<PageTagAttribute("分类导航-企业大全","company")>
	Public shared Function CreateCompanyClass(optional ByVal bigclassnum as integer=40 , optional byval columnNum as integer=2, optional byval smallclassnum as integer=10, optional byval ShowSmallclassNum as boolean=true, optional CssOne as string="", optional CssTwo as string="")

		dim javaStr
		javaStr="<table width=""98%"" border=""0"" cellspacing=""2"" cellpadding=""2"" align=center><tr> "
		dim BigclassRs
		BigclassRs = DBMS.Execute("select top " & bigclassnum & " * from Asean_BigClass order By PBC_reorder Asc,id desc",1,1)
		dim n,m
		n = 0
		' RecordCount, available on this keyset cursor, lets the row-break test below know which
		' class is the last.
		m = BigclassRs.recordcount
	    
		do while Not Bigclassrs.eof
			n=n+1
			dim number

			' The pattern only matches an id wrapped in commas. For example, id 5 matches
			' ",3,5,8," but not ",15,", so stored lists need commas at both ends.
			number=DBMS.ExecScalar("select count(*) from Asean_Company where C_ProductsBClas like '%," & Bigclassrs("ID").Value & ",%'")
	        
			javaStr=javaStr &"<td valign=top><img src="""& AppConst.SiteUrl &"/images/dot.gif""><a href="""&GetListUrl(bigclassrs("id").Value, "Company",,,)&""" target=""_blank"" class="""& CssOne &""""&"> " & bigclassrs("PBC_name").Value & "</a></strong><font color=#cccccc>("& number &")</font><br>"

			if ShowSmallclassNum then
				dim SmalClasRs
				
				' Runs one count query and one small-class query per big class, so the number of
				' queries grows with bigclassnum.
				SmalClasRs=dbms.Execute("select top "&smallclassnum & " *  from Asean_SmallClass where PSC_bigid=" & Bigclassrs("id").Value & " order by  PSC_reorder Asc,id desc",1,1)
				do while not(SmalClasRs.eof)
					javaStr=javaStr &"<nobr><a href="""&GetSortUrl(bigclassrs("id").Value, Smalclasrs("id").Value, "Company",,,)&"""><span class="""&CssTwo &""">"&Smalclasrs("PSC_name").Value & "</span></a> &nbsp; </nobr>"
					Smalclasrs.movenext()
				loop
				smalclasrs.close()
			end if
			javaStr=javaStr &"</td>"
			' Adds a spacer after every cell except the last in a row. With columnNum=2, cell 1
			' gets one and cell 2 does not.
			if(n mod columnNum<>0) then
				javaStr=javaStr &"<td width=10></td>"
			end if
			' Ends a row after every columnNum cells unless this was the last class. With 5
			' classes and columnNum=2, rows break after 2 and 4. A columnNum of 0 makes Mod throw.
			if(n mod columnNum=0 and m<>n) then
				javaStr=javaStr &"</tr><tr>"
			end if
			bigClassRs.movenext()
		loop
		bigClasSrs.close()
		javaStr=javaStr & "</tr>"
    
		javaStr=javaStr &"</table>"
		return javaStr
	End Function
	

	''' <summary>
	''' Returns bare &lt;li&gt; items, so the caller supplies the list element. C_Unit LIKE '%4%'
	''' matches any value containing the character 4, such as "14". Higher member levels come first.
	''' </summary>
	<PageTagAttribute("获取推荐企业列表", "company")> _
	Public Shared Function CreateCompanyTuiJian(Optional ByVal compNum As Integer = 20, Optional ByVal textLen As Integer = 28)
		Dim javaStr, companyRs
		javaStr = ""
		companyRs = DBMS.Execute("select Top " & compNum & " C.ID,C.C_Name,C.C_Userid,C.C_mb,m.M_Habitus from Asean_Company C left join Asean_Member M on(M.m_userid=C.c_userid) where C.C_Unit like '%4%' and c.C_tjunit=1  Order by m.M_Habitus DESC,C.id desc", 1, 1)
		Do While Not companyRs.Eof
			javaStr = javaStr & "<li>"
			javaStr = javaStr & GetCompanyHyperlink(companyRs("M_Habitus").Value, companyRs("id").Value, companyRs("C_userid").Value, companyRs("C_Name").Value, textLen, False)
			javaStr = javaStr & "</li>"
			companyRs.MoveNext()
		Loop
		companyRs.close()
		companyRs = Nothing
		Return javaStr
	End Function


	<PageTagAttribute("获取最新加入企业列表", "company")> _
	Public Shared Function CreateNewCompany(Optional ByVal rowCount As Integer = 20, Optional ByVal textLen As Integer = 28) As String
		Dim javaStr, companyRs
		javaStr = ""
		' The <>0 test is not true for a NULL M_Habitus, so companies with no member row are
		' excluded.
		companyRs = DBMS.Execute("select top " & rowCount & " C_name,C_info,C.id,C.C_userid,C_mb,M_Habitus from Asean_Company C left join Asean_Member M ON(C.c_userid=M.M_userid) Where M.M_Habitus<>0 order by C.id desc", 1, 1)
		Do While Not companyRs.eof
			javaStr = javaStr & "<li>"
			javaStr = javaStr & GetCompanyHyperlink(companyRs("M_Habitus").Value, companyRs("id").Value, companyRs("C_userid").Value, companyRs("C_Name").Value, textLen, False)
			javaStr = javaStr & "</li>"
			companyRs.movenext()
		Loop
		companyRs.close()
		companyRs = Nothing
		Return javaStr
	End Function


	Public Shared Function GetMemberInfo(ByVal userid As String, Optional ByVal columnName As String = "M_name")
		' The column is bracketed with any ] doubled, so it stays a single identifier. userid has
		' its quotes doubled.
		Return DBMS.ExecScalar("select [" & Replace(columnName, "]", "]]") & "] from Asean_Member where M_userid='" & Replace(userid, "'", "''") & "'")
	End Function

End Class
