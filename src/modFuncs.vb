' Queries Active Directory over LDAP for groups, users and organizational units, and converts
' distinguished names to readable names and back. Get_Groups and Get_OUs fill frmMain.htGroup2DN
' and frmMain.htOU2DN, keyed by the same readable names they return in a comma-joined list, so a
' name picked from that list can be mapped back to its distinguished name. Get_AD_Dept_Name and
' GroupAddUser bind to frmMain.strDomain, which must be set first. Search errors are shown in a
' message box, and whatever was gathered so far is returned instead of being thrown.
Imports System.DirectoryServices

Module modFuncs
    ''' <summary>
    ''' Maximum is set before Value because a ProgressBar throws when Value falls outside
    ''' Minimum..Maximum. DoEvents lets the form repaint during long UI-thread loops, but it also
    ''' lets other queued events run in the middle of the caller's work.
    ''' </summary>
    Public Sub Progress(ByVal iMax As Integer, ByVal iCur As Integer)
        frmMain.pbMain.Maximum = iMax
        frmMain.pbMain.Value = iCur
        frmMain.pbMain.Update()
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Returns the sAMAccountNames of all groups found, joined by commas, or "" when nothing is
    ''' found or the search fails.
    ''' </summary>
    Public Function Get_Groups(ByVal strDomainName) As String
        Dim oEntry As New DirectoryEntry("LDAP://" + Trim(strDomainName))
        Dim oSearcher As New DirectorySearcher(oEntry)
        Dim result As SearchResult
        Dim results As SearchResultCollection
        Dim strGroupList As String = ""

        oSearcher.PropertiesToLoad.Add("sAMAccountName")
        oSearcher.PropertiesToLoad.Add("member")
        oSearcher.PropertiesToLoad.Add("distinguishedName")
        oSearcher.PropertiesToLoad.Remove("ADsPath")
        oSearcher.Filter = "(&(objectClass=group))"

        strGroupList = ""
        Try
            results = oSearcher.FindAll()
            For Each result In results
                Dim sName As String = result.Properties("sAMAccountName")(0)
                ' Assigning through the indexer overwrites an existing key, so a repeated name
                ' keeps the last distinguished name instead of throwing.
                frmMain.htGroup2DN(sName) = result.Properties("distinguishedName")(0)
                strGroupList = strGroupList + sName + ","
            Next 'result
            results.Dispose()

        Catch e As Exception
            MsgBox("An error has occurred! could not get groups!" + vbNewLine + "Error: " + e.Message)
        End Try
        oSearcher.Dispose()
        oEntry.Dispose()

        ' Drops the single trailing comma left by the loop.
        If strGroupList.EndsWith(",") Then
            strGroupList = strGroupList.Substring(0, strGroupList.Length - 1)
        End If
        Return strGroupList
    End Function

    ''' <summary>
    ''' Any strReturnType other than "username" returns distinguished names. The array is empty
    ''' when no user matches.
    ''' </summary>
    Public Function Get_Users(ByVal strDomainName As String, Optional ByVal strReturnType As String = "username") As String()
        Dim strUsers() As String = {}
        Dim searchstring As String
        Dim oEntry As New DirectoryEntry("LDAP://" + Trim(strDomainName))
        Dim oSearcher As New DirectorySearcher(oEntry)
        Dim result As SearchResult
        Dim results As SearchResultCollection
        Dim counter As Integer = 0
        searchstring = ""

        ' With bUseEmail set, only users that have a mail attribute are listed. Computer objects
        ' are of class user too, so they are left out.
        If frmMain.bUseEmail Then
            searchstring = "(&(objectClass=user)(!(objectClass=computer))(mail=*))"
        Else
            searchstring = "(&(objectClass=user)(!(objectClass=computer)))"
        End If



        oSearcher.PropertiesToLoad.Add("sAMAccountName")
        oSearcher.PropertiesToLoad.Add("member")
        oSearcher.PropertiesToLoad.Add("distinguishedName")
        oSearcher.PropertiesToLoad.Remove("ADsPath")
        oSearcher.Filter = searchstring

        Try
            results = oSearcher.FindAll()
            counter = 0
            For Each result In results
                Dim sName As String
                
                If strReturnType = "username" Then
                    sName = result.Properties("sAMAccountName")(0)
                Else
                    sName = result.Properties("distinguishedName")(0)
                End If

                ' The array grows by one slot per result, so it always holds exactly counter
                ' entries.
                ReDim Preserve strUsers(counter)
                strUsers(counter) = sName
                counter = counter + 1
            Next 'result
            results.Dispose()

        Catch e As Exception
            MsgBox("An error has occurred! could not get groups!" + vbNewLine + "Error: " + e.Message)
        End Try
        oSearcher.Dispose()
        oEntry.Dispose()

        Return strUsers
    End Function

    Public Function Get_OUs(ByVal strDomainName) As String
        Dim oEntry As New DirectoryEntry("LDAP://" + Trim(strDomainName))
        Dim oSearcher As New DirectorySearcher(oEntry)
        Dim result As SearchResult
        Dim results As SearchResultCollection
        Dim strOUList As String = ""

        oSearcher.PropertiesToLoad.Add("member")
        oSearcher.PropertiesToLoad.Add("distinguishedName")
        oSearcher.PropertiesToLoad.Remove("ADsPath")
        oSearcher.Filter = "(&(objectClass=organizationalUnit))"

        strOUList = ""
        Try
            results = oSearcher.FindAll()
            Dim strTempOU As String
            Dim strReadableOU As String
            strTempOU = ""
            For Each result In results
                strTempOU = result.Properties("distinguishedName")(0)
                ' Keeps only results that have an OU component. The readable path from
                ' ConvertDomain becomes the hashtable key, e.g.
                ' "OU=Sales,OU=East,DC=corp,DC=local" is stored under "East\Sales".
                If strTempOU.IndexOf("OU=") <> -1 Then
                    strReadableOU = ConvertDomain(strTempOU)
                    frmMain.htOU2DN(strReadableOU) = strTempOU
                    strOUList = strOUList + strReadableOU + ","
                End If
            Next 'result
            results.Dispose()

        Catch e As Exception
            MsgBox("An error has occurred! could not get OUs!" + vbNewLine + "Error: " + e.Message)
        End Try
        oSearcher.Dispose()
        oEntry.Dispose()

        If strOUList.EndsWith(",") Then
            strOUList = strOUList.Substring(0, strOUList.Length - 1)
        End If
        Return strOUList
    End Function

    Public Function Get_AD_Dept_Name(ByVal strUsername As String) As String
        Dim oEntry As New DirectoryEntry("LDAP://" + frmMain.strDomain)
        Dim oSearcher As New DirectorySearcher(oEntry)
        Dim results As SearchResultCollection
        Dim strDept(), strData As String
        Dim strTmp As String = ""
        Dim strDeptName As String = ""
        Dim ch(0) As Char
        Dim i As Integer

        ' VariantType.Null.ToString() is the literal "Null", so both an empty name and that text
        ' return "" without searching.
        If strUsername = "" Or strUsername = VariantType.Null.ToString() Then Return ""
        oSearcher.PropertiesToLoad.Add("distinguishedName")
        oSearcher.PropertiesToLoad.Remove("ADsPath")
        oSearcher.Filter = "(&(sAMAccountName=" + EscapeLdapFilterValue(strUsername) + "))"
        Try
             results = oSearcher.FindAll()

        Catch exError As Exception
            MsgBox("Get_Dept_from_AD -- " + exError.Message)
            ' "-1" tells a failed search apart from the "" returned for an empty name.
            Return "-1"
        End Try

            strData = results(0).Properties("distinguishedName")(0).ToString()
            ch(0) = ","
            strDept = strData.Split(ch)

        ' The OU parts are walked from the root outward and joined behind "DC". Element 1 of that
        ' path is the outermost OU. For "CN=Ann,OU=Staff,OU=Sales,DC=corp,DC=local" the path is
        ' "DC\Sales\Staff", so the method returns "Sales".
        strDeptName = "DC"

        For i = strDept.Length - 1 To 0 Step -1
            If strDept(i).IndexOf("OU=") <> -1 Then
                ' Substring from index 3 strips the "OU=" prefix.
                strDeptName = strDeptName + "\" + strDept(i).Substring(3, strDept(i).Length - 3)
            End If
        Next
        Dim chSlash(0) As Char
        chSlash(0) = "\"
        strTmp = Trim(strDeptName.Split(chSlash)(1))
        Return strTmp
    End Function

    ''' <summary>
    ''' Replaces each filter metacharacter with a backslash and its two-digit hex code, so a user
    ''' name cannot change the filter's structure. For example, "a*b" becomes "a\2ab". The escaping
    ''' works per character, so a backslash is never escaped twice.
    ''' </summary>
    Private Function EscapeLdapFilterValue(ByVal strValue As String) As String
        If strValue Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In strValue
            Select Case c
                Case "\"c
                    sb.Append("\5c")
                Case "*"c
                    sb.Append("\2a")
                Case "("c
                    sb.Append("\28")
                Case ")"c
                    sb.Append("\29")
                Case ChrW(0)
                    sb.Append("\00")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

    Public Function ConvertDomain(ByVal strDN As String) As String
        Dim strDomaintemp() As String
        Dim ch(0) As Char
        Dim i, j As Integer
        Dim strFinal
        strFinal = ""
        j = 0

        ch(0) = ","
        strDomaintemp = strDN.Split(ch)

        ' Walks the parts from the root outward and keeps only OU parts, so CN and DC parts are
        ' dropped. j places a backslash before every OU except the first. A DN with no OU yields
        ' "".
        For i = strDomaintemp.Length - 1 To 0 Step -1
            If strDomaintemp(i).IndexOf("OU=") <> -1 Then
                If j = 0 Then
                    strFinal = strFinal & strDomaintemp(i).Substring(3)
                Else
                    strFinal = strFinal & "\" & strDomaintemp(i).Substring(3)
                End If
                j = j + 1
            End If
        Next

        Return strFinal
    End Function

    Public Function DomaintoDN(ByVal strDomain As String) As String
        Dim strFinal As String
        strFinal = ""

        ' "corp.local" becomes "DC=corp,DC=local". This is the inverse of GetDomain.
        strFinal = "DC=" + strDomain.Replace(".", ",DC=")

        Return strFinal
    End Function

    ''' <summary>
    ''' strGroup is a distinguished name used as the object path on the domain server, and strUser
    ''' must be a distinguished name because member holds DNs. Returns 1 when the commit succeeds
    ''' and 0 otherwise, with the error discarded.
    ''' </summary>
    Public Function GroupAddUser(ByVal strGroup As String, ByVal strUser As String)
        Dim iReturnVal As Integer = 0
        Dim oGroupEntry As New DirectoryEntry("LDAP://" & frmMain.strDomain & "/" & strGroup)
        ' The addition exists only in the local property cache until CommitChanges writes it. A
        ' rejected write, such as adding an existing member, leaves the return value at 0.
        oGroupEntry.Properties("member").Add(strUser)

        Try
            oGroupEntry.CommitChanges()
            iReturnVal = 1
        Catch e As Exception

        End Try
        oGroupEntry.Dispose()
        Return iReturnVal
    End Function

    Public Function GetDomain(ByVal strDN As String) As String
        Dim strFinal As String
        ' Keeps everything from the first "DC=" onward, then turns the DC parts into dotted form.
        ' "CN=Ann,OU=Sales,DC=corp,DC=local" becomes "DC=corp,DC=local" and then "corp.local".
        strFinal = strDN.Substring(strDN.IndexOf("DC="), strDN.Length - strDN.IndexOf("DC="))
        ' ",DC=" is replaced before the bare "DC=" so the separators become dots and only the
        ' leading prefix is removed.
        strFinal = strFinal.Replace(",DC=", ".")
        strFinal = strFinal.Replace("DC=", "")
        Return strFinal
    End Function
End Module
