' Stand-in for the WindowsFirewallHelper library (not served by any registry): the firewall that
' 005_Preuninstall reads and edits. It holds its rules in memory; a run or a test seeds them.

Namespace WindowsFirewallHelper

    ''' <summary>A firewall rule, known to its callers by its name.</summary>
    Public Interface IFirewallRule
        ReadOnly Property FriendlyName As String
    End Interface

    ''' <summary>The firewall of this machine, with its rules.</summary>
    Public Class FirewallManager

        Public Shared ReadOnly Property Instance As New FirewallManager()

        Public ReadOnly Property Rules As ICollection(Of IFirewallRule) = New List(Of IFirewallRule)()

    End Class

End Namespace

Namespace WindowsFirewallHelper.FirewallRules

    ''' <summary>A rule that a caller adds to FirewallManager.Instance.Rules.</summary>
    Public Class FirewallRule
        Implements IFirewallRule

        Public Sub New(friendlyName As String)
            Me.FriendlyName = friendlyName
        End Sub

        Public ReadOnly Property FriendlyName As String Implements IFirewallRule.FriendlyName

    End Class

End Namespace
