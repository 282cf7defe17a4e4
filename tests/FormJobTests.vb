' Each job through frmIpMain as the program joins it, on a fresh copy of the stand-in registry.
Public Class FormJobTests
	Implements IDisposable

	Private Shared ReadOnly strStore As String = Path.Combine(Path.GetTempPath(), "MassIpAdder.Tests.Registry")
	Private objForm As frmIpMain

	Shared Sub New()
		' Mono reads MONO_REGISTRY_PATH at the first registry access; netsh inherits it and PATH.
		Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", strStore)
		' Prepending the output folder means a program looked up by name is found there before
		' anywhere else on PATH.
		Environment.SetEnvironmentVariable("PATH", AppDomain.CurrentDomain.BaseDirectory & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
	End Sub

	Public Sub New()
		' The old store is deleted first, so every test starts from the shipped copy and not from
		' one a previous test changed.
		If Directory.Exists(strStore) Then Directory.Delete(strStore, True)
		My.Computer.FileSystem.CopyDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "registry"), strStore)
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		If objForm IsNot Nothing Then objForm.Dispose()
	End Sub

	' Opens the window and returns the text of any message box that its load showed. A caption
	' without "2003" sends the form down the registry path.
	Private Function Start(ByVal blnWmi As Boolean) As String
		If Not blnWmi Then
			' The key is opened writable and changed before the form exists, so the form's load
			' already sees the new caption.
			Using objKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion", True)
				objKey.SetValue("ProductName", "Microsoft Windows XP")
			End Using
		End If
		objForm = New frmIpMain
		' Show runs under Answer, so a box raised during load is closed and its text returned; a
		' clean load gives Nothing.
		Return Answer(AddressOf objForm.Show)
	End Function

	Private Function Find(ByVal strName As String) As Object
		Return objForm.Controls(strName)
	End Function

	' Chooses an adapter the way a user's choice does.
	Private Sub Choose(ByVal strAdapter As String)
		' Setting SelectedIndex alone does not raise SelectionChangeCommitted, which WinForms
		' fires only on user action, so the handler is then called directly.
		Find("cmbAdapters").SelectedIndex = Find("cmbAdapters").Items.IndexOf(strAdapter)
		objForm.cmbAdapters_SelectionChangeCommitted(Find("cmbAdapters"), EventArgs.Empty)
	End Sub

	Private Function Listed(ByVal strComboName As String) As String()
		Return CType(Find(strComboName), ComboBox).Items.Cast(Of String)().ToArray()
	End Function

	' Runs a step, closes any message box it opens, and returns the last box's text.
	Private Function Answer(ByVal objStep As Action) As String
		Dim strMessage As String = Nothing
		' The timer ticks on the UI thread even while a modal box runs its own message loop, so it
		' can close the box while objStep is still blocked in it.
		Using objTimer As New Timer With {.Interval = 100}
			AddHandler objTimer.Tick, Sub()
				' OpenForms is copied first because closing a form changes the live collection.
				' Every form other than the tested one is treated as a box, and its private
				' msgbox_text field is read by reflection.
				For Each objOpen As Form In Application.OpenForms.Cast(Of Form)().ToArray()
					If objOpen IsNot objForm Then
						strMessage = objOpen.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objOpen)
						objOpen.Close()
					End If
				Next
			End Sub
			objTimer.Start()
			objStep()
		End Using
		Return strMessage
	End Function

	<Theory>
	<InlineData(True)>
	<InlineData(False)>
	Public Sub StartListsAdaptersAndTheSelectedAdaptersIps(ByVal blnWmi As Boolean)
		Assert.Null(Start(blnWmi))

		' The names are sorted before comparing, while the assertion after it still requires the
		' first entry to be selected.
		Assert.Equal({"Local Area Connection", "Local Area Connection 2"}, Listed("cmbAdapters").OrderBy(Function(s) s))
		Assert.Equal(0, Find("cmbAdapters").SelectedIndex)
		' Which adapter comes first is not fixed here, so the expected IPs follow whichever name
		' is shown.
		If Find("cmbAdapters").Text = "Local Area Connection" Then
			Assert.Equal({"192.0.2.10", "192.0.2.11"}, Listed("cmbIpsAssignedToAdapter"))
			Assert.Equal("(2) ips", Find("lblIpCount").Text)
		Else
			Assert.Empty(Listed("cmbIpsAssignedToAdapter"))
			Assert.Equal("", Find("lblIpCount").Text)
		End If
	End Sub

	<Theory>
	<InlineData(True)>
	<InlineData(False)>
	Public Sub ChoosingAnAdapterShowsItsIpsAndEnablesEntryOnlyWhereSomeAreBound(ByVal blnWmi As Boolean)
		Assert.Null(Start(blnWmi))

		Choose("Local Area Connection")
		Assert.Equal({"192.0.2.10", "192.0.2.11"}, Listed("cmbIpsAssignedToAdapter"))
		Assert.Equal("(2) ips", Find("lblIpCount").Text)
		Assert.True(Find("txtIpEntryBox").Enabled)
		Assert.False(Find("btnAddIps").Enabled)

		' Text is typed before switching to the adapter without IPs, so the buttons must be
		' disabled even with text present.
		Find("txtIpEntryBox").Text = "192.0.2.20/255.255.255.0"
		Choose("Local Area Connection 2")
		Assert.Empty(Listed("cmbIpsAssignedToAdapter"))
		Assert.Equal("", Find("lblIpCount").Text)
		Assert.False(Find("txtIpEntryBox").Enabled)
		Assert.False(Find("btnAddIps").Enabled)
		Assert.False(Find("btnRemoveIps").Enabled)
	End Sub

	' A DHCP adapter has no static IPAddress value; another adapter may have no interface key.
	<Theory>
	<InlineData(False)>
	<InlineData(True)>
	Public Sub ChoosingAnAdapterWithNoIpAddressValueOrKeyListsNone(ByVal blnNoKey As Boolean)
		' The store keeps each key as a folder holding values.xml; an empty values file leaves the
		' key without values, and deleting the folder removes the key.
		Dim strInterface As String = Path.Combine(strStore, "LocalMachine/system/currentcontrolset/services/tcpip/parameters/interfaces/{9d5e7c31-2f0a-4b8e-a1c6-3e4f5a6b7c8d}")
		If blnNoKey Then Directory.Delete(strInterface, True) Else File.WriteAllText(Path.Combine(strInterface, "values.xml"), "<values/>")
		Assert.Null(Start(False))

		' Choosing the first adapter beforehand makes the second choice replace a filled list.
		Choose("Local Area Connection")
		Choose("Local Area Connection 2")
		Assert.Empty(Listed("cmbIpsAssignedToAdapter"))
		Assert.Equal("", Find("lblIpCount").Text)
		Assert.False(Find("txtIpEntryBox").Enabled)
	End Sub

	<Fact>
	Public Sub TypingEnablesAddAndRemoveAndClearingDisablesThem()
		Assert.Null(Start(True))
		Choose("Local Area Connection")

		Find("txtIpEntryBox").Text = "192.0.2.20/255.255.255.0"
		Assert.True(Find("btnAddIps").Enabled)
		Assert.True(Find("btnRemoveIps").Enabled)
		Find("txtIpEntryBox").Text = ""
		Assert.False(Find("btnAddIps").Enabled)
		Assert.False(Find("btnRemoveIps").Enabled)
	End Sub

	<Fact>
	Public Sub AddBindsEachWellFormedLineAndPassesOverTheRest()
		Assert.Null(Start(True))
		Choose("Local Area Connection")
		' Only the first two lines are address/mask pairs; a non-numeric octet and a line without
		' a mask are passed over, so the count is 2.
		Find("txtIpEntryBox").Text = "192.0.2.20/255.255.255.0" & vbLf & "192.0.2.21/255.255.255.0" & vbLf & "192.0.2.x/255.255.255.0" & vbLf & "192.0.2.30"

		Assert.Contains("Processed 2 ips.", Answer(Sub() Find("btnAddIps").PerformClick()))
		Assert.Equal({"192.0.2.10", "192.0.2.11", "192.0.2.20", "192.0.2.21"}, Listed("cmbIpsAssignedToAdapter"))
		Assert.Equal("(4) ips", Find("lblIpCount").Text)
	End Sub

	<Fact>
	Public Sub RemoveUnbindsTheAddressPartOfEachWellFormedLine()
		Assert.Null(Start(False))
		Choose("Local Area Connection")
		' CrLf here and Lf in the add test cover both line endings; delete takes only the address,
		' so the mask is dropped.
		Find("txtIpEntryBox").Text = "192.0.2.x" & vbCrLf & "192.0.2.10/255.255.255.0"

		Assert.Contains("Processed 1 ips.", Answer(Sub() Find("btnRemoveIps").PerformClick()))
		Assert.Equal({"192.0.2.11"}, Listed("cmbIpsAssignedToAdapter"))
		Assert.Equal("(1) ip", Find("lblIpCount").Text)
	End Sub

	<Fact>
	Public Sub StartWithNoAdapterReportsTheLoadError()
		' Removing every adapter folder leaves the class key empty, and the load then shows its
		' error in a box.
		For Each strAdapterKey In Directory.GetDirectories(Path.Combine(strStore, "LocalMachine/system/currentcontrolset/control/network/{4d36e972-e325-11ce-bfc1-08002be10318}"))
			Directory.Delete(strAdapterKey, True)
		Next

		Assert.StartsWith("Error Event: ", Start(True))
		Assert.Empty(Listed("cmbAdapters"))
	End Sub

	<Fact>
	Public Sub AddOnAnAdapterWithNoBoundIpsChangesNothing()
		Assert.Null(Start(True))
		Choose("Local Area Connection 2")
		Find("txtIpEntryBox").Text = "192.0.2.20/255.255.255.0"

		' The method is called directly because PerformClick does nothing on the disabled add
		' button.
		Assert.StartsWith("Cannot bind/assign ips to adapter with no existing ips!", Answer(AddressOf objForm.AddIpsToAdapter))
		' Choosing again refreshes the list, so an empty list shows that no address was bound.
		Choose("Local Area Connection 2")
		Assert.Empty(Listed("cmbIpsAssignedToAdapter"))
	End Sub

End Class
