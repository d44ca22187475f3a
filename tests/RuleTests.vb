Imports Xunit
Imports AD_OU2Group

Public Class RuleTests
    <Fact>
    Public Sub ConvertDomainJoinsOUsOutermostFirst()
        ' OU parts join outermost first with backslashes, dropping CN and DC; a DN without OU
        ' gives empty.
        Assert.Equal("Staff\Sales", modFuncs.ConvertDomain("CN=Ann Lee,OU=Sales,OU=Staff,DC=corp,DC=local"))
        Assert.Equal("", modFuncs.ConvertDomain("CN=Users,DC=corp,DC=local"))
    End Sub

    <Fact>
    Public Sub GetDomainTurnsADNIntoItsDottedDomain()
        ' DC parts are joined with dots.
        Assert.Equal("corp.local", modFuncs.GetDomain("CN=All Staff,OU=Groups,DC=corp,DC=local"))
    End Sub
End Class
