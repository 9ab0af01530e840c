<% Dim TopCount As Integer = 0 %>
<% Integer.TryParse(Convert.ToString(Input(0)), TopCount) %>
SELECT TOP <%= TopCount %> * FROM Aldano_works
