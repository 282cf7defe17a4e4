' Stand-in for Windows' netsh.exe: it takes the two commands that Mass Ip Adder sends and does
' their work on the machine's registry (under Mono, the store that MONO_REGISTRY_PATH names):
'   interface ip add address "<connection name>" <address> <mask>
'   interface ip delete address "<connection name>" <address>
' Anything else, an unknown connection name or an address the adapter does not hold is refused
' with a line on standard error and exit code 1, and nothing is changed.
Module Netsh

	Private Const NetworkClassKeyPath As String = "SYSTEM\CurrentControlSet\Control\Network\{4D36E972-E325-11CE-BFC1-08002BE10318}"
	Private Const InterfacesKeyPath As String = "SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces\"

	Function Main(ByVal arrArgs As String()) As Integer
		Dim strCommand As String = LCase(String.Join(" ", arrArgs, 0, Math.Min(4, arrArgs.Length)))
		Dim blnAdd As Boolean = (strCommand = "interface ip add address" And arrArgs.Length = 7)
		Dim strAdapterKey As String
		Dim lstIps As List(Of String)
		Dim lstMasks As List(Of String)
		Dim intPosition As Integer

		If Not blnAdd And Not (strCommand = "interface ip delete address" And arrArgs.Length = 6) Then
			Return Refuse("The following command was not found: " & String.Join(" ", arrArgs))
		End If
		strAdapterKey = FindAdapterKey(arrArgs(4))
		If strAdapterKey Is Nothing Then
			Return Refuse("The interface """ & arrArgs(4) & """ was not found.")
		End If

		' Each address's mask stands at the same position in SubnetMask.
		Using objInterface = Registry.LocalMachine.CreateSubKey(InterfacesKeyPath & strAdapterKey)
			lstIps = New List(Of String)(CType(objInterface.GetValue("IPAddress", New String() {}), String()))
			lstMasks = New List(Of String)(CType(objInterface.GetValue("SubnetMask", New String() {}), String()))
			If blnAdd Then
				lstIps.Add(arrArgs(5))
				lstMasks.Add(arrArgs(6))
			Else
				intPosition = lstIps.IndexOf(arrArgs(5))
				If intPosition < 0 Then
					Return Refuse("The address " & arrArgs(5) & " is not bound to """ & arrArgs(4) & """.")
				End If
				lstIps.RemoveAt(intPosition)
				If intPosition < lstMasks.Count Then
					lstMasks.RemoveAt(intPosition)
				End If
			End If
			objInterface.SetValue("IPAddress", lstIps.ToArray(), RegistryValueKind.MultiString)
			objInterface.SetValue("SubnetMask", lstMasks.ToArray(), RegistryValueKind.MultiString)
		End Using
		Return 0
	End Function

	' Returns the key of the adapter whose Connection Name is the given one, or Nothing.
	Private Function FindAdapterKey(ByVal strConnectionName As String) As String
		Using objClassKey = Registry.LocalMachine.OpenSubKey(NetworkClassKeyPath)
			For Each strAdapterKey In objClassKey.GetSubKeyNames()
				Using objConnection = objClassKey.OpenSubKey(strAdapterKey & "\Connection")
					If objConnection IsNot Nothing AndAlso String.Compare(Convert.ToString(objConnection.GetValue("Name")), strConnectionName, True) = 0 Then
						Return strAdapterKey
					End If
				End Using
			Next
		End Using
		Return Nothing
	End Function

	Private Function Refuse(ByVal strMessage As String) As Integer
		Console.Error.WriteLine(strMessage)
		Return 1
	End Function

End Module
