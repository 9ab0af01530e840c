<% Dim model As String = Regex.Replace(CStr(Input(0)), "\W", "") %>
SELECT a.*, b.ClassName, s.Smallname FROM Asean_<%= model %> a LEFT JOIN Asean_<%= model %>bigclass b ON a.BigClassID = b.ID LEFT JOIN Asean_<%= model %>smlclass s ON a.SmlClassid = s.ID WHERE a.passed=1 AND a.deled=0 AND a.id=<%= Val(CStr(Input(1))) %>
