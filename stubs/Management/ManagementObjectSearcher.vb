' Stand-in for Windows' WMI (System.Management), which Mono lacks: ManagementObjectSearcher answers
' the WQL that Mass Ip Adder sends, "select <properties> from <class> [where <property>=<value>]",
' from the machine's registry. Only the members that the program calls are here.
Namespace Global.System.Management

	Public Class ObjectQuery
		Public Property QueryString As String
	End Class

	Public Class ManagementObject
		Private ReadOnly hshProperties As Dictionary(Of String, Object)

		Friend Sub New(ByVal hshValues As Dictionary(Of String, Object))
			hshProperties = hshValues
		End Sub

		Public Function GetPropertyValue(ByVal strPropertyName As String) As Object
			Return hshProperties(strPropertyName)
		End Function
	End Class

	Public Class ManagementObjectSearcher
		Implements IDisposable

		Private Const NetworkClassKeyPath As String = "SYSTEM\CurrentControlSet\Control\Network\{4D36E972-E325-11CE-BFC1-08002BE10318}"
		Private Const InterfacesKeyPath As String = "SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces\"

		Public Property Query As ObjectQuery

		Public Function [Get]() As List(Of ManagementObject)
			' A value is a number or a double-quoted string in which \\ and \" stand for \ and ".
			Dim objMatch As Match = Regex.Match(Query.QueryString, "^\s*select\s+(.+?)\s+from\s+(\w+)(?:\s+where\s+(\w+)\s*=\s*(?:""((?:[^""\\]|\\.)*)""|(\d+)))?\s*$", RegexOptions.IgnoreCase)
			Dim strValue As String
			Dim lstResult As New List(Of ManagementObject)

			If Not objMatch.Success Then
				Throw New ArgumentException("Invalid query: " & Query.QueryString)
			End If
			strValue = Regex.Replace(objMatch.Groups(4).Value, "\\(.)", "$1") & objMatch.Groups(5).Value
			For Each hshRow In ReadRows(objMatch.Groups(2).Value)
				' WQL compares strings without regard to case.
				If objMatch.Groups(3).Success AndAlso String.Compare(Convert.ToString(hshRow(objMatch.Groups(3).Value)), strValue, True) <> 0 Then
					Continue For
				End If
				Dim hshSelected As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
				For Each strProperty In objMatch.Groups(1).Value.Split(","c)
					hshSelected(Trim(strProperty)) = hshRow(Trim(strProperty))
				Next
				lstResult.Add(New ManagementObject(hshSelected))
			Next
			Return lstResult
		End Function

		' Every key is closed as soon as it is read: under Mono an open key keeps the values that
		' were first read from it, and would hide netsh's later changes.
		Private Shared Function ReadRows(ByVal strClass As String) As List(Of Dictionary(Of String, Object))
			Dim lstRows As New List(Of Dictionary(Of String, Object))
			Dim arrAdapterKeys As String()

			Select Case LCase(strClass)
				Case "win32_operatingsystem"
					Using objKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
						lstRows.Add(NewRow("Caption", objKey.GetValue("ProductName")))
					End Using
				Case "win32_networkadapter", "win32_networkadapterconfiguration"
					Using objClassKey = Registry.LocalMachine.OpenSubKey(NetworkClassKeyPath)
						arrAdapterKeys = objClassKey.GetSubKeyNames()
					End Using
					' An adapter's Index is its position in the class key's list, in both classes.
					For intIndex = 0 To arrAdapterKeys.Length - 1
						If LCase(strClass) = "win32_networkadapter" Then
							Using objConnection = Registry.LocalMachine.OpenSubKey(NetworkClassKeyPath & "\" & arrAdapterKeys(intIndex) & "\Connection")
								lstRows.Add(NewRow("NetConnectionID", If(objConnection Is Nothing, Nothing, objConnection.GetValue("Name"))))
							End Using
						Else
							Using objInterface = Registry.LocalMachine.OpenSubKey(InterfacesKeyPath & arrAdapterKeys(intIndex))
								Dim arrIps As String() = If(objInterface Is Nothing, New String() {}, CType(objInterface.GetValue("IPAddress", New String() {}), String()))
								arrIps = Array.FindAll(arrIps, Function(strIp) strIp <> "")
								lstRows.Add(NewRow("IPAddress", If(arrIps.Length = 0, Nothing, arrIps)))
							End Using
						End If
						lstRows(intIndex)("Index") = intIndex
					Next
				Case Else
					Throw New ArgumentException("Invalid class: " & strClass)
			End Select
			Return lstRows
		End Function

		Private Shared Function NewRow(ByVal strProperty As String, ByVal objValue As Object) As Dictionary(Of String, Object)
			Dim hshRow As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
			hshRow(strProperty) = objValue
			Return hshRow
		End Function

		' The keys are closed as they are read, so there is nothing left to release.
		Public Sub Dispose() Implements IDisposable.Dispose
		End Sub

	End Class

End Namespace
