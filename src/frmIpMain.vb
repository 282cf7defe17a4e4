' Lists a machine's network connections and their IP addresses in a form, and adds or removes
' extra addresses on the chosen connection by running netsh. At load and whenever the adapter
' choice changes, the OS caption from WMI picks the path. A caption containing "2003" reads
' connection names and addresses from WMI; anything else reads them from the registry, where
' DispNetAdapters2000 must run first to fill the name-to-key table that EnumerateIps2000 looks up.
' Add and remove read one entry per line from the entry box and run one netsh call per valid
' entry. They then re-list the adapter's addresses so the combo shows what the system now holds.
#Region " Imports "

Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Dns
Imports System.Text.RegularExpressions
Imports System
Imports System.Data
Imports Microsoft.Win32
Imports System.Management
Imports Microsoft.VisualBasic
#End Region

Public Class frmIpMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Maps each connection display name to its adapter instance subkey name. Only the registry
	''' path fills it, and EnumerateIps2000 reads it.
	''' </summary>
	Dim hshAdapterNameTable As New Hashtable

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	''' <summary>
	''' Selecting index 0 throws when no adapter was listed; the Catch then reports it and the
	''' address list stays empty.
	''' </summary>
	Public Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		Dim sOSversion As String
		sOSversion = GetOSVersion()
		If InStr(sOSversion, "2003") Then
			Try
				DispNetAdapters2003()
				cmbAdapters.SelectedIndex = 0
				EnumerateIps2003(cmbAdapters.Text)
			Catch e1 As Exception
				MsgBox("Error Event: " & ControlChars.CrLf & e1.Message, MsgBoxStyle.Critical, "Error on Program Load")
			End Try
		Else
			Try
				DispNetAdapters2000()
				cmbAdapters.SelectedIndex = 0
				EnumerateIps2000(cmbAdapters.Text)
			Catch e1 As Exception
				MsgBox("Error Event: " & ControlChars.CrLf & e1.Message, MsgBoxStyle.Critical, "Error on Program Load")
			End Try
		End If
	End Sub

	''' <summary>
	''' Returns the Caption of the last Win32_OperatingSystem instance, trimmed. Callers only test
	''' whether it contains "2003".
	''' </summary>
	Public Function GetOSVersion()
		Dim query As New ManagementObjectSearcher
		Dim objItem As Object
		Dim objMgmt As New ObjectQuery
		Dim sOSversion As String

		objMgmt.QueryString = "select Caption from Win32_OperatingSystem"
		query.Query = objMgmt

		For Each objItem In query.Get()
			sOSversion = Trim(Convert.ToString(objItem.GetPropertyValue("Caption")))
		Next
		query.Dispose()
		Return sOSversion
	End Function

	Private Sub DispNetAdapters2003()
		Dim objItem As Object
		Dim objSearcher As New ManagementObjectSearcher
		Dim objMgmt As New ObjectQuery
		Dim strName As String

		objMgmt.QueryString = "select NetConnectionID from Win32_NetworkAdapter"
		objSearcher.Query = objMgmt

		Try
			For Each objItem In objSearcher.Get()
				strName = Trim(Convert.ToString(objItem.GetPropertyValue("NetConnectionID")))
				' Adapters with no connection name come back as empty strings here and are left
				' out of the list.
				If StrComp(strName, "") = 0 Then
				Else
					cmbAdapters.Items.Add(strName)
				End If
			Next
		Catch e1 As Exception
			MsgBox("Error Event: " & ControlChars.CrLf & e1.Message, MsgBoxStyle.Critical, "Error Enumerating Adapters")
		End Try
		objMgmt.QueryString = ""
		objSearcher.Dispose()
	End Sub

	Private Sub DispNetAdapters2000()
		Dim AdapterInstance As Integer
		Dim NetworkDeviceKey As Integer
		Dim AdapterKeyName As String
		Dim NetworkDeviceKeyNames As Object
		Dim AdapterInstanceNumbers As Object
		Dim AdapterClass As String
		Dim AdapterDisplayName As String      ' Net adapter name used by the user
		Dim objRegNetworkDeviceKey As RegistryKey
		Dim objRegAdapterInstanceList As RegistryKey
		Dim objRegConnectionKey As RegistryKey
		Dim objRegNetworkDeviceList As RegistryKey
		' Under this key, each class GUID subkey with Class = "Net" holds one subkey per adapter
		' instance, each with a Connection\Name value.
		Dim NetworkDeviceKeyPath As String = "SYSTEM\CurrentControlSet\Control\Network"

		' Cleared so a second call does not hit duplicate keys on Add.
		hshAdapterNameTable.Clear()

		Try
			' Enumerate Network Devices that have the {4D........} tag in the key name
			objRegNetworkDeviceList = Registry.LocalMachine.OpenSubKey(NetworkDeviceKeyPath, False)

			NetworkDeviceKeyNames = objRegNetworkDeviceList.GetSubKeyNames()

			' CheckDescriptions key value to determine installed Net Adapters
			For NetworkDeviceKey = 0 To UBound(NetworkDeviceKeyNames)
				' This ensures only the {4D36E972-E325-11CE-BFC1-08002BE10318} keys are returned.
				If InStr(NetworkDeviceKeyNames(NetworkDeviceKey), "{") Then

					'Test and see if this is a Net Device
					objRegNetworkDeviceKey = Registry.LocalMachine.OpenSubKey(NetworkDeviceKeyPath & "\" & NetworkDeviceKeyNames(NetworkDeviceKey), False)
					' A missing Class value yields Nothing, which does not equal "Net", so that
					' key is skipped.
					AdapterClass = objRegNetworkDeviceKey.GetValue("Class")
					objRegNetworkDeviceKey.Close()
					If AdapterClass = "Net" Then

						objRegAdapterInstanceList = Registry.LocalMachine.OpenSubKey(NetworkDeviceKeyPath & "\" & NetworkDeviceKeyNames(NetworkDeviceKey), False)

						AdapterInstanceNumbers = objRegAdapterInstanceList.GetSubKeyNames()

						' The ubound value for AdapterInstanceNumbers determines how many Net Devices are installed.
						For AdapterInstance = 0 To UBound(AdapterInstanceNumbers)

							AdapterKeyName = AdapterInstanceNumbers(AdapterInstance)

							' This Key is ignored when enumerating through the installed adapter descriptions.
							If AdapterKeyName = "Descriptions" Then
								GoTo NextAdapter
							End If

							' An instance without a Connection subkey makes OpenSubKey return
							' Nothing. The GetValue call then throws, and the Catch below ends the
							' whole enumeration.
							objRegConnectionKey = Registry.LocalMachine.OpenSubKey(NetworkDeviceKeyPath & "\" & NetworkDeviceKeyNames(NetworkDeviceKey) & "\" & AdapterKeyName & "\Connection", False)
							AdapterDisplayName = CType(objRegConnectionKey.GetValue("Name"), String)
							objRegConnectionKey.Close()
							' Hashtable.Add throws on a repeated display name or a Nothing name,
							' which also lands in the Catch and stops listing further adapters.
							hshAdapterNameTable.Add(AdapterDisplayName, AdapterKeyName)
							cmbAdapters.Items.Add(AdapterDisplayName)

NextAdapter:

						Next
						objRegAdapterInstanceList.Close()
					Else
						GoTo NextAdapter2
					End If
				Else
					GoTo NextAdapter2
				End If
NextAdapter2:
			Next
		Catch e1 As Exception
			MsgBox("Error Event: " & ControlChars.CrLf & e1.Message, MsgBoxStyle.Critical, "Error Enumerating Adapters")
		End Try

		NetworkDeviceKey = Nothing

		objRegConnectionKey.Close()
		objRegAdapterInstanceList.Close()
		objRegAdapterInstanceList = Nothing
		objRegNetworkDeviceKey.Close()
		objRegNetworkDeviceKey = Nothing
		objRegNetworkDeviceList.Close()
		objRegNetworkDeviceList = Nothing
		NetworkDeviceKeyNames = Nothing
	End Sub

	Private Sub EnumerateIps2003(ByVal strAdapterName)
		Dim objItem As Object
		Dim objSearcher As New ManagementObjectSearcher
		Dim objMgmt As New ObjectQuery
		Dim objConfigSearcher As New ManagementObjectSearcher
		Dim objConfigMgmt As New ObjectQuery
		Dim intAdapterIndex As Integer
		Dim strIpAddress As String
		Dim strTrimmedIP As String
		Dim intIPnumber As Integer
		Dim intIpCount As Integer

		cmbIpsAssignedToAdapter.Items.Clear()

		' Backslashes and double quotes are escaped for the WQL string literal, so a name such as
		' a"b is sent as a\"b.
		objMgmt.QueryString = "select Index from Win32_NetworkAdapter where NetConnectionID=""" & Replace(Replace(Convert.ToString(strAdapterName), "\", "\\"), """", "\""") & """"
		objSearcher.Query = objMgmt

		For Each objItem In objSearcher.Get()
			' With several matches the last Index wins. With none, it stays 0 and the next query
			' asks for Index=0.
			intAdapterIndex = CType(Trim(objItem.GetPropertyValue("Index")), Integer)
		Next
		objConfigMgmt.QueryString = "select IPAddress from Win32_NetworkAdapterConfiguration where Index=" & intAdapterIndex
		objConfigSearcher.Query = objConfigMgmt

		For Each objItem In objConfigSearcher.Get()
			' Convert.ToString turns a Nothing IPAddress into "" and a String array into its type
			' name. This test therefore only separates adapters with no address array from those
			' with one.
			strTrimmedIP = Trim(Convert.ToString(objItem.GetPropertyValue("IPAddress")))
			If strTrimmedIP = "" Then
			Else
				intIPnumber = 0
				For Each strIpAddress In objItem.GetPropertyValue("IPAddress")
					intIPnumber = intIPnumber + 1
					cmbIpsAssignedToAdapter.Items.Add(strIpAddress)
				Next
			End If
			If intIPnumber > 0 Then
				cmbIpsAssignedToAdapter.SelectedIndex = 0
			End If
		Next
		' The label reads "(1) ip" for one address, "(3) ips" for three, and is blank for none.
		intIpCount = cmbIpsAssignedToAdapter.Items.Count
		If intIpCount = 1 Then
			lblIpCount.Text = "(" & cmbIpsAssignedToAdapter.Items.Count & ")" & " ip"
		ElseIf intIpCount > 1 Then
			lblIpCount.Text = "(" & cmbIpsAssignedToAdapter.Items.Count & ")" & " ips"
		Else
			lblIpCount.Text = ""
		End If
		objSearcher.Dispose()
		objConfigSearcher.Dispose()
	End Sub

	Private Sub EnumerateIps2000(ByVal strAdapterName)
		Dim strIpAddress As Object
		Dim strTrimmedIP As String
		Dim intIPnumber As Integer
		Dim objRegInterfaceKey As RegistryKey
		Dim strAdapterKeyToQuery As String
		Dim intIpCount As Integer

		cmbIpsAssignedToAdapter.Items.Clear()

		' Turns the display name into the instance key name stored by DispNetAdapters2000, which
		' names the adapter's subkey under Tcpip\Parameters\Interfaces.
		strAdapterKeyToQuery = hshAdapterNameTable.Item(strAdapterName)
		objRegInterfaceKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces\" & strAdapterKeyToQuery, False)
		' IPAddress is a multi-string value and comes back as a String array. An adapter with no
		' interface key, or with no static IPAddress value, lists none.
		strIpAddress = New String() {}
		If Not objRegInterfaceKey Is Nothing Then strIpAddress = objRegInterfaceKey.GetValue("IPAddress", strIpAddress)
		For Each strTrimmedIP In strIpAddress
			strTrimmedIP = Trim(Convert.ToString(strTrimmedIP))
			If StrComp(strTrimmedIP, "") = 0 Then
			Else
				intIPnumber = 0
				intIPnumber = intIPnumber + 1
				cmbIpsAssignedToAdapter.Items.Add(strTrimmedIP)
			End If
			If intIPnumber > 0 Then
				cmbIpsAssignedToAdapter.SelectedIndex = 0
			End If
		Next

		' Same label rule as the WMI path: "(1) ip", "(n) ips", or blank.
		intIpCount = cmbIpsAssignedToAdapter.Items.Count
		If intIpCount = 1 Then
			lblIpCount.Text = "(" & cmbIpsAssignedToAdapter.Items.Count & ")" & " ip"
		ElseIf intIpCount > 1 Then
			lblIpCount.Text = "(" & cmbIpsAssignedToAdapter.Items.Count & ")" & " ips"
		Else
			lblIpCount.Text = ""
		End If
		If Not objRegInterfaceKey Is Nothing Then objRegInterfaceKey.Close()
	End Sub

	Public Sub AddIpsToAdapter()
		Dim sOSversion As String
		Dim objIp As Object
		Dim arrIps1 As String()
		Dim arrIps2 As String()
		Dim strNDIsIp1 As String
		Dim strNDIsIp2 As String
		Dim intItemsProcessed As Integer

		pbrWorking.Visible = True
		' The bar's range is the number of addresses already on the adapter, not the number of
		' entries. When it fills, it restarts from zero.
		pbrWorking.Maximum = cmbIpsAssignedToAdapter.Items.Count
		sOSversion = GetOSVersion()
		' From here on, a failing statement does not stop the method; execution carries on with
		' the next statement.
		On Error Resume Next
		' Adding is refused for an adapter with no listed address, the same condition that
		' disables the entry box on selection.
		If cmbIpsAssignedToAdapter.Items.Count = 0 Then
			MsgBox("Cannot bind/assign ips to adapter with no existing ips!" & ControlChars.CrLf & "Please select another Network Adapter Name.", MsgBoxStyle.Critical, "Application Error")
		Else
			' A line ends at CR or LF, so a CR LF pair leaves an empty piece, which the checks
			' below pass over.
			arrIps1 = txtIpEntryBox.Text.Split(ControlChars.CrLf.ToCharArray())
			intItemsProcessed = 0
			For Each objIp In arrIps1
				strNDIsIp1 = ""
				strNDIsIp2 = ""
				arrIps2 = Split(objIp, "/")
				strNDIsIp1 = Replace(Replace(Replace(Replace(Trim(arrIps2(0)), vbTab, ""), " ", ""), ControlChars.CrLf, ""), ControlChars.Lf, "")
				strNDIsIp2 = Replace(Replace(Replace(Replace(Trim(arrIps2(1)), vbTab, ""), " ", ""), ControlChars.CrLf, ""), ControlChars.Lf, "")
				' Both parts must be non-empty and four dot-separated groups of one to three
				' digits. Anything else is passed over without a call.
				If (strNDIsIp1 = "") Or (strNDIsIp2 = "") Or (Regex.Match(strNDIsIp1, "^\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}$").Success = False) Or (Regex.Match(strNDIsIp2, "^\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}$").Success = False) Then
				Else

					Shell("netsh.exe interface ip add address """ & cmbAdapters.Text & """ " & strNDIsIp1 & " " & strNDIsIp2, vbHide, True)

					intItemsProcessed = intItemsProcessed + 1
					If pbrWorking.Value < pbrWorking.Maximum Then
						pbrWorking.PerformStep()
						pbrWorking.Refresh()
					Else
						pbrWorking.Value = 0
						pbrWorking.Refresh()
						pbrWorking.PerformStep()
						pbrWorking.Refresh()
					End If
				End If
				pbrWorking.Refresh()
			Next
			' The bar is reset, and the list is read back from the system rather than from the
			' entries, so it shows only the bindings that took effect.
			pbrWorking.Value = 0
			If InStr(sOSversion, "2003") Then
				EnumerateIps2003(cmbAdapters.Text)
			Else
				EnumerateIps2000(cmbAdapters.Text)
			End If
			pbrWorking.ResetText()
			pbrWorking.Visible = False
			' The count covers entries that passed validation and were sent to netsh, whatever
			' netsh itself reported.
			MsgBox("All valid additional ip entries added to selected Network Adapter." & ControlChars.NewLine & "Processed " & intItemsProcessed & " ips." & ControlChars.NewLine & "Please check ip bindings and ping newly added ips.", MsgBoxStyle.Information, "Add Ips Completed")
		End If
	End Sub

	Private Sub RemoveIpsFromAdapter()
		Dim sOSversion As String
		Dim objIp As Object
		Dim arrIps1 As String()
		Dim arrIps2 As String()
		Dim strNDIsIp1 As String
		Dim intItemsProcessed As Integer

		pbrWorking.Visible = True
		pbrWorking.Maximum = cmbIpsAssignedToAdapter.Items.Count
		sOSversion = GetOSVersion()
		On Error Resume Next
		If cmbIpsAssignedToAdapter.Items.Count = 0 Then
			MsgBox("Cannot remove ips from adapter with no existing ips!" & ControlChars.CrLf & "Please select another Network Adapter Name.", MsgBoxStyle.Critical, "Application Error")
		Else
			' A line ends at CR or LF, so a CR LF pair leaves an empty piece, which the check
			' below passes over.
			arrIps2 = txtIpEntryBox.Text.Split(ControlChars.CrLf.ToCharArray())
			intItemsProcessed = 0
			For Each objIp In arrIps2
				strNDIsIp1 = ""
				arrIps1 = Split(objIp, "/")
				strNDIsIp1 = Replace(Replace(Replace(Replace(Trim(arrIps1(0)), vbTab, ""), " ", ""), ControlChars.CrLf, ""), ControlChars.Lf, "")
				' Only the address part is checked and used. A mask after "/" is ignored, so the
				' same lines serve for both add and remove.
				If (strNDIsIp1 = "") Or (Regex.Match(strNDIsIp1, "^\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}$").Success = False) Then
					GoTo ProcessNextIp
				Else

					' Sends netsh.exe interface ip delete address with the adapter name in quotes
					' and the bare address, waiting for netsh to exit.
					Shell("netsh.exe interface ip delete address """ & cmbAdapters.Text & """ " & strNDIsIp1, vbHide, True)

					intItemsProcessed = intItemsProcessed + 1
					If pbrWorking.Value < pbrWorking.Maximum Then
						pbrWorking.PerformStep()
						pbrWorking.Refresh()
					Else
						pbrWorking.Value = 0
						pbrWorking.Refresh()
						pbrWorking.PerformStep()
						pbrWorking.Refresh()
					End If
				End If
ProcessNextIp:
			Next
			' Re-reads the adapter's addresses so the combo reflects what was actually removed.
			pbrWorking.Value = 0
			If InStr(sOSversion, "2003") Then
				EnumerateIps2003(cmbAdapters.Text)
			Else
				EnumerateIps2000(cmbAdapters.Text)
			End If
			pbrWorking.ResetText()
			pbrWorking.Visible = False
			MsgBox("All valid additional ip entries removed from selected Network Adapter." & ControlChars.NewLine & "Processed " & intItemsProcessed & " ips." & ControlChars.NewLine & "Please check ip bindings.", MsgBoxStyle.Information, "Remove Ips Completed")
		End If
	End Sub

	''' <summary>
	''' Refreshes the address list for the newly chosen adapter, then sets the controls. The entry
	''' box is usable only when the adapter has addresses, and the buttons also need text in the
	''' box.
	''' </summary>
	Public Sub cmbAdapters_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAdapters.SelectionChangeCommitted
		Dim objOsVersion
		objOsVersion = GetOSVersion()
		If InStr(objOsVersion, "2003") Then
			EnumerateIps2003(cmbAdapters.Text)
		Else
			EnumerateIps2000(cmbAdapters.Text)
		End If
		If cmbIpsAssignedToAdapter.Items.Count = 0 Then
			txtIpEntryBox.Enabled = False
			btnAddIps.Enabled = False
			btnRemoveIps.Enabled = False
		Else
			txtIpEntryBox.Enabled = True
			If txtIpEntryBox.TextLength = 0 Then
			Else
				btnAddIps.Enabled = True
				btnRemoveIps.Enabled = True
			End If
		End If
	End Sub

	''' <summary>
	''' Enables both buttons whenever the box holds any text, without checking the adapter's address
	''' count. Add and remove repeat that check themselves.
	''' </summary>
	Private Sub txtIpEntryBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtIpEntryBox.TextChanged
		If StrComp(txtIpEntryBox.Text, "") = 0 Then
			btnAddIps.Enabled = False
			btnRemoveIps.Enabled = False
		Else
			btnAddIps.Enabled = True
			btnRemoveIps.Enabled = True
		End If
	End Sub

	Private Sub btnAddIps_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddIps.Click
		AddIpsToAdapter()
	End Sub

	Private Sub btnRemoveIps_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemoveIps.Click
		RemoveIpsFromAdapter()
	End Sub

End Class
