' Turns pipe-separated name=value strings into lists of AprParam, merges up to three layers of
' them, and writes a list back as a string. Text passes through Params.GetCleanParams and is then
' split by StringToAprParams. MergeParams lets the third layer override the second, and the second
' override the first. GetAprParamValue and SetAprParamValue read and change single entries, and
' SerializeAprParams joins the list again. The \SkipList parameter holds its own '::'-separated
' list, which SetAprSkipValue parses into AprSkipParam items, edits and stores back.
Imports HelpersObnorelPublic

Public Class PhoneParams
	''' <summary>
	''' The constructor drops a single trailing '=' from the name, so 'Mode=' becomes 'Mode', and
	''' stores the value unchanged.
	''' </summary>
	Public Class AprParam
		Public Name As String
		Public Value As String

		Public Sub New(_name As String, _value As String)
			Name = _name
			Value = _value
			If Name > "" AndAlso Name.EndsWith("=") Then
				Name = Name.Substring(0, Name.Length - 1)
			End If
		End Sub
	End Class

	''' <summary>
	''' SkipValueType stays NotSet when the text is empty or matches no SkipListValue name; 'never'
	''' resolves to NEVER because both sides are upper-cased.
	''' </summary>
	Public Class AprSkipParam
		Public Name As String
		Public SkipValueString As String
		Public SkipValueType As Enums.SkipListValue

		Public Sub New(_name As String, _value As String)
			Name = _name
			If Name > "" AndAlso Name.EndsWith("=") Then
				Name = Name.Substring(0, Name.Length - 1)
			End If
			SkipValueString = _value
			If SkipValueString > "" Then
				For Each item In [Enum].GetValues(GetType(Enums.SkipListValue))
					If SkipValueString.ToUpper() = [Enum].GetName(GetType(Enums.SkipListValue), item).ToUpper() Then
						SkipValueType = item
						Exit For
					End If
				Next
			End If
		End Sub
	End Class

	Public Shared Function GetDbAprParams(params01 As String, params02 As String, params03 As String) As List(Of AprParam)
		Return MergeParams(params01, params02, params03)
	End Function

	''' <summary>
	''' A missing row contributes an empty string and so no parameters; otherwise the row's 'params'
	''' column is used.
	''' </summary>
	Public Shared Function GetDbAprParams(drParams01 As DataRow, drParams02 As DataRow, drParams03 As DataRow) As List(Of AprParam)
		Dim params01 = ""
		Dim params02 = ""
		Dim params03 = ""
		If drParams01 IsNot Nothing Then
			params01 = CStr(drParams01("params"))
		End If
		If drParams02 IsNot Nothing Then
			params02 = CStr(drParams02("params"))
		End If
		If drParams03 IsNot Nothing Then
			params03 = CStr(drParams03("params"))
		End If
		Return MergeParams(params01, params02, params03)
	End Function

	Public Shared Function StringToAprParams(strParams As String, Optional isGroupParams As Boolean = False) As List(Of AprParam)
		Dim aprParams = New List(Of AprParam)

		strParams = Params.GetCleanParams(strParams, isGroupParams)

		For Each tmp As String In Split(strParams, "|")
			' Entries without '=' or starting with ';' are skipped; the value is everything after
			' the first '=', so 'url=a=b' gives name 'url' and value 'a=b'.
			If tmp > "" AndAlso (tmp.IndexOf("=") > -1 And Not tmp.StartsWith(";")) Then
				Dim strName = tmp.Substring(0, tmp.IndexOf("="))
				Dim strValue = tmp.Substring(tmp.IndexOf("=") + 1)
				aprParams.Add(New AprParam(strName, strValue))
			End If
		Next
		Return aprParams
	End Function

	Public Shared Function MergeParams(params01 As String, params02 As String, params03 As String) As List(Of AprParam)
		Dim aprParams01 = StringToAprParams(params01) 'basic params for all customers
		Dim aprParams02 = StringToAprParams(params02) 'preset params per brand and customer
		Dim aprParams03 = StringToAprParams(params03, True)
		Return MergeParams(aprParams01, aprParams02, aprParams03)
	End Function

	''' <summary>
	''' Example: layers 'a=1|b=2', 'b=5|c=6' and 'a=9|d=7' merge to a=9, b=5, d=7, c=6. First-layer
	''' names keep their order and take the highest layer's value; unseen names from the third
	''' layer, then from the second, are appended.
	''' </summary>
	Public Shared Function MergeParams(aprParams01 As List(Of AprParam), aprParams02 As List(Of AprParam), aprParams03 As List(Of AprParam)) As List(Of AprParam)
		Dim aprParams = New List(Of AprParam)
		For Each aprParam01 As AprParam In aprParams01
			Dim pValue01 = aprParam01.Value
			Dim aprParam03 = GetAprParam(aprParams03, aprParam01.Name)
			Dim aprParam02 = GetAprParam(aprParams02, aprParam01.Name)

			If aprParam03 IsNot Nothing Then
				pValue01 = aprParam03.Value
			ElseIf aprParam02 IsNot Nothing Then
				pValue01 = aprParam02.Value
			End If
			aprParams.Add(New AprParam(aprParam01.Name, pValue01))
		Next


		' The check runs against the growing result, so a name repeated within one layer is added
		' only once, from its first occurrence.
		For Each param As AprParam In aprParams03
			Dim tmpAprParam As AprParam
			tmpAprParam = GetAprParam(aprParams, param.Name)
			If tmpAprParam Is Nothing Then
				aprParams.Add(param)
			End If
		Next

		For Each aprParam02 As AprParam In aprParams02
			Dim tmpAprParam As AprParam
			tmpAprParam = GetAprParam(aprParams, aprParam02.Name)
			If tmpAprParam Is Nothing Then
				aprParams.Add(aprParam02)
			End If
		Next

		Return aprParams
	End Function

	''' <summary>
	''' Returns the first entry whose lower-cased name equals paramName lower-cased, or Nothing;
	''' entries with an empty name never match.
	''' </summary>
	Friend Shared Function GetAprParam(aprParams As List(Of AprParam), paramName As String) As AprParam
		Dim tmpAprParam As AprParam = Nothing
		For Each param As AprParam In aprParams
			If param.Name > "" AndAlso param.Name.ToLower = paramName.ToLower Then
				tmpAprParam = param
				Exit For
			End If
		Next
		Return tmpAprParam
	End Function

	Public Shared Function GetAprParamValue(aprParams As List(Of AprParam), paramName As String) As String
		Dim paramValue = ""
		Dim p = aprParams.Find(Function(x) Common.StringsEqual(x.Name, paramName))
		If p IsNot Nothing Then
			paramValue = p.Value
		End If

		' Once the value starts or ends with '::', Trim removes every ':' at both ends, so ':x::'
		' becomes 'x', while ':x:' is left as is.
		If Not String.IsNullOrEmpty(paramValue) Then
			Do While (paramValue.StartsWith("::") Or paramValue.EndsWith("::"))
				paramValue = paramValue.Trim("::".ToCharArray)
			Loop
		End If

		Return paramValue
	End Function

	''' <summary>
	''' Updates the first matching entry in place, or appends a new entry when none matches.
	''' </summary>
	Public Shared Sub SetAprParamValue(ByRef aprParams As List(Of AprParam), paramName As String, paramValue As String)
		Dim p = aprParams.Find(Function(x) Common.StringsEqual(x.Name, paramName))
		If p Is Nothing Then
			aprParams.Add(New AprParam(paramName, paramValue))
		Else
			p.Value = paramValue
		End If
	End Sub

	''' <summary>
	''' Joins entries as 'a=1|b=2'; an empty list gives an empty string.
	''' </summary>
	Public Shared Function SerializeAprParams(aprParams As List(Of AprParam)) As String
		Dim sb = New System.Text.StringBuilder()

		For Each param As AprParam In aprParams
			sb.AppendFormat("{0}={1}{2}", param.Name, param.Value, "|")
		Next
		If sb.Length > 0 Then
			sb.Remove(sb.Length - "|".Length, "|".Length)
		End If
		Return sb.ToString
	End Function

	Friend Shared Function StringToAprSkipParams(SkipListValue As String) As List(Of AprSkipParam)
		Dim aprSkipParams = New List(Of AprSkipParam)

		For Each tmp As String In Split(SkipListValue, "::")
			If tmp > "" AndAlso tmp.IndexOf("=") > -1 Then
				Dim strName = tmp.Substring(0, tmp.IndexOf("="))
				Dim strValue = tmp.Substring(tmp.IndexOf("=") + 1)
				aprSkipParams.Add(New AprSkipParam(strName, strValue))
			End If
		Next
		Return aprSkipParams
	End Function


	''' <summary>
	''' Only entries already in \SkipList are changed; if paramName has no entry, nothing is added.
	''' Example: 'Mode=ALWAYS::Url=NEVER' with Mode set to EXISTS becomes 'Mode=EXISTS::Url=NEVER'.
	''' </summary>
	Public Shared Sub SetAprSkipValue(ByRef aprParams As List(Of AprParam), paramName As String, skipValue As Enums.SkipListValue)

		If skipValue = Enums.SkipListValue.NotSet Then
			Exit Sub
		End If
		Dim aprSkipParams = StringToAprSkipParams(GetAprParamValue(aprParams, "\SkipList"))

		Dim sb = New System.Text.StringBuilder()
		For Each skipParam In aprSkipParams
			If skipParam.Name = paramName Then
				skipParam.SkipValueString = [Enum].GetName(GetType(Enums.SkipListValue), skipValue).ToUpper
				skipParam.SkipValueType = skipValue
			End If
			sb.AppendFormat("{0}={1}{2}", skipParam.Name, skipParam.SkipValueString, "::")
		Next

		If sb.Length > 0 Then
			sb.Remove(sb.Length - "::".Length, "::".Length)
		End If
		' SetAprParamValue adds \SkipList when it was absent, even with an empty value.
		SetAprParamValue(aprParams, "\SkipList", sb.ToString)
	End Sub
End Class
