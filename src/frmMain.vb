Public Class frmMain
    Public Shared strDomain As String = ""
    Public Shared htGroup2DN As New Hashtable
    Public Shared htOU2DN As New Hashtable
    Public Shared bUseEmail As Boolean = False

    Sub ShowGroups()
        Dim iX As Integer = 0
        Dim strOUs, strGroups As String
        Dim strOU, strTestOU, strTestOUs() As String
        Dim strGroup, strTestGroup, strTestGroups() As String
        ' The checkbox is copied into bUseEmail when the lists load, not when the group is
        ' populated.
        If chkbxEmail.Checked = True Then
            bUseEmail = True
        Else
            bUseEmail = False
        End If

        strDomain = txtbxDomain.Text
        strOUs = Get_OUs(strDomain)
        iX = 0
        cbxOUs.Items.Clear()

        'add a bit of sorting so we can make things easier later
        For Each strOU In strOUs.Split(",")
            ' Split always returns at least one element, so the array exists before sorting.
            ReDim Preserve strTestOUs(iX)
            strTestOUs(iX) = strOU
            iX += 1
        Next
        Array.Sort(strTestOUs)

        For Each strTestOU In strTestOUs
            cbxOUs.Items.Add(strTestOU)
        Next

        strDomain = txtbxDomain.Text
        strGroups = Get_Groups(strDomain)
        iX = 0
        cbxGroups.Items.Clear()

        'add a bit of sorting so we can make things easier later
        For Each strGroup In strGroups.Split(",")
            ReDim Preserve strTestGroups(iX)
            strTestGroups(iX) = strGroup
            iX += 1
        Next
        Array.Sort(strTestGroups)

        For Each strTestGroup In strTestGroups
            cbxGroups.Items.Add(strTestGroup)
        Next

    End Sub

    Sub OU2Group()
        Dim strUsers() As String
        Dim strTestUser As String
        Dim iX As Integer = 0
        Dim iCtr As Integer = 0
        iX = 0

        'Get domain if we have not already
        If strDomain.IndexOf(".") = -1 Then
            ' A name without a dot is not fully qualified, so the domain comes from the chosen
            ' group's entry.
            strDomain = GetDomain(htGroup2DN(cbxGroups.Text))
        End If

        ' The combo text is the key into htOU2DN, so text not found there looks up Nothing.
        strUsers = Get_Users(strDomain & "/" & htOU2DN(cbxOUs.Text), "DN")
        iX = 0
        For Each strTestUser In strUsers
            Progress(strUsers.Length, iX)
            ' if the value is not null, add the user to the group (if they exist) and increment our counter by 1.
            If strTestUser <> "" Then
                iCtr += GroupAddUser(htGroup2DN(cbxGroups.Text), strTestUser)
            End If
            iX += 1
        Next
        Progress(strUsers.Length, strUsers.Length)
        MsgBox("DONE - Added " & iCtr & " users to group!")

    End Sub

    Private Sub btnShowGroups_Click(sender As Object, e As EventArgs) Handles btnShowGroups.Click
        If txtbxDomain.Text <> "" Then
            ShowGroups()
        Else
            MsgBox("Please type a domain name into the appropriate box!")
        End If
    End Sub

    Private Sub btnPopulateGroup_Click(sender As Object, e As EventArgs) Handles btnPopulateGroup.Click
        If htOU2DN.ContainsKey(cbxOUs.Text) And htGroup2DN.ContainsKey(cbxGroups.Text) Then
            OU2Group()
        Else
            MsgBox("Please pick an OU and a group from the lists!")
        End If
    End Sub
End Class
