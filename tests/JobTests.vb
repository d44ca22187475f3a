Imports System.DirectoryServices
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports AD_OU2Group

' Drives the default frmMain instance, which modFuncs also writes to, against the stand-in
' directory of stubs/.
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Default frmMain instance from My.Forms; tests drive it by setting control values and calling
    ''' PerformClick.
    ''' </summary>
    Private frm As frmMain

    ''' <summary>
    ''' xUnit builds a new JobTests for each test, so this runs before every test and Dispose after
    ''' it.
    ''' </summary>
    Public Sub New()
        ' Reloads the sample directory, so each test starts from its known group membership.
        Process.Start("bash", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/start-directory.sh")).WaitForExit()
        frm = AD_OU2Group.My.MyProject.Forms.frmMain
        frm.Show()
    End Sub

    ''' <summary>
    ''' Closing the shown default form disposes it, so the next test's constructor gets a fresh
    ''' frmMain.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        frm.Close()
    End Sub

    ' Clicks the button and closes the message box that the click shows; returns its text.
    Private Function ClickAndCloseMessage(ByVal btn As Button) As String
        Dim strMessage As String = Nothing
        ' A Windows Forms timer ticks on the UI thread, and the message box's modal loop keeps
        ' pumping messages while PerformClick blocks, so the handler runs every 200 ms until the
        ' box is closed.
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 For Each oForm As Form In Application.OpenForms
                                     If oForm IsNot frm Then
                                         ' Takes the first open form other than frm as the message
                                         ' box, reads its private msgbox_text field by reflection,
                                         ' then closes it so the click can return.
                                         strMessage = oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oForm)
                                         oForm.Close()
                                         Exit For
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Try
            btn.PerformClick()
        Finally
            ' Stopped in Finally, even if the click throws, so a leftover timer cannot close forms
            ' in later tests.
            tmr.Stop()
        End Try
        ' Nothing when the click showed no other form.
        Return strMessage
    End Function

    ''' <summary>
    ''' Sets the domain and email box as a user would, then loads the OU and group lists from
    ''' corp.local.
    ''' </summary>
    Private Sub ShowGroups(ByVal bEmailOnly As Boolean)
        frm.txtbxDomain.Text = "corp.local"
        frm.chkbxEmail.Checked = bEmailOnly
        frm.btnShowGroups.PerformClick()
    End Sub

    Private Function Members(ByVal strGroup As String) As String()
        ' The group's DN comes from the table the form fills, so ShowGroups must run earlier in
        ' the test.
        Dim oGroup As New DirectoryEntry("LDAP://corp.local/" & CStr(frmMain.htGroup2DN(strGroup)))
        ' Upper-cases and sorts the member DNs so assertions do not depend on the directory's case
        ' or order; a group with no members gives an empty array.
        Return oGroup.Properties("member").Cast(Of String)().Select(Function(s) s.ToUpper()).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub ShowGroupsListsSortedOUsAndGroupsWithTheirDNs()
        ShowGroups(False)
        ' Nested OUs appear as their path joined by backslashes, outermost first, and both lists
        ' come out sorted.
        Assert.Equal({"Contractors", "Groups", "Staff", "Staff\Sales"}, frm.cbxOUs.Items.Cast(Of String)())
        Assert.Equal({"AllStaff", "SalesTeam", "StaffMail"}, frm.cbxGroups.Items.Cast(Of String)())
        Assert.Equal("OU=Sales,OU=Staff,DC=corp,DC=local", frmMain.htOU2DN("Staff\Sales"))
        Assert.Equal("CN=All Staff,OU=Groups,DC=corp,DC=local", frmMain.htGroup2DN("AllStaff"))
    End Sub

    <Fact>
    Public Sub ShowGroupsWithNoDomainAsksForOne()
        frm.txtbxDomain.Text = ""
        Assert.Equal("Please type a domain name into the appropriate box!", ClickAndCloseMessage(frm.btnShowGroups))
        Assert.Empty(frm.cbxOUs.Items)
        Assert.Empty(frm.cbxGroups.Items)
    End Sub

    <Fact>
    Public Sub ShowGroupsWithAnUnreachableDomainReportsTheError()
        frm.txtbxDomain.Text = "nosuch.local"
        ' Only the start of the text is checked, so whatever follows it may vary.
        Assert.StartsWith("An error has occurred! could not get groups!", ClickAndCloseMessage(frm.btnShowGroups))
    End Sub

    <Fact>
    Public Sub PopulateGroupAddsEveryUserUnderTheOU()
        ShowGroups(False)
        frm.cbxOUs.Text = "Staff"
        frm.cbxGroups.Text = "AllStaff"
        ' Three users, since Ann Lee and Bob Cole sit in the nested Sales OU and Cara Diaz
        ' directly in Staff.
        Assert.Equal("DONE - Added 3 users to group!", ClickAndCloseMessage(frm.btnPopulateGroup))
        Assert.Equal({"CN=ANN LEE,OU=SALES,OU=STAFF,DC=CORP,DC=LOCAL", "CN=BOB COLE,OU=SALES,OU=STAFF,DC=CORP,DC=LOCAL", "CN=CARA DIAZ,OU=STAFF,DC=CORP,DC=LOCAL"}, Members("AllStaff"))
        ' Users already in the group fail to commit and are not counted.
        Assert.Equal("DONE - Added 0 users to group!", ClickAndCloseMessage(frm.btnPopulateGroup))
        ' An OU that holds no users adds none.
        frm.cbxOUs.Text = "Groups"
        Assert.Equal("DONE - Added 0 users to group!", ClickAndCloseMessage(frm.btnPopulateGroup))
    End Sub

    <Fact>
    Public Sub PopulateGroupWithoutAListedOUAndGroupAsksForThem()
        ' As before Show Groups: no domain and nothing picked.
        frmMain.strDomain = ""
        frm.cbxOUs.Text = ""
        frm.cbxGroups.Text = ""
        Assert.Equal("Please pick an OU and a group from the lists!", ClickAndCloseMessage(frm.btnPopulateGroup))
        ' A group but no OU: no user of the domain is added.
        ShowGroups(False)
        frm.cbxGroups.Text = "AllStaff"
        Assert.Equal("Please pick an OU and a group from the lists!", ClickAndCloseMessage(frm.btnPopulateGroup))
        ' Empty membership shows the refused click added nobody.
        Assert.Empty(Members("AllStaff"))
    End Sub

    <Fact>
    Public Sub PopulateGroupWithTheEmailBoxAddsOnlyUsersWithMail()
        ShowGroups(True)
        frm.cbxOUs.Text = "Staff"
        frm.cbxGroups.Text = "StaffMail"
        ' Two of the three Staff users count; Bob Cole is left out of the email-only run.
        Assert.Equal("DONE - Added 2 users to group!", ClickAndCloseMessage(frm.btnPopulateGroup))
        Assert.Equal({"CN=ANN LEE,OU=SALES,OU=STAFF,DC=CORP,DC=LOCAL", "CN=CARA DIAZ,OU=STAFF,DC=CORP,DC=LOCAL"}, Members("StaffMail"))
    End Sub
End Class
