''' <summary>
''' Adds rules to the Windows firewall through its COM objects.
''' </summary>
Public Class FirewallService
    Private Const NET_FW_RULE_DIR_IN As Integer = 1
    Private Const NET_FW_ACTION_ALLOW As Integer = 1

    ''' <summary>
    ''' Adds an inbound rule that allows the program at Path. False when the firewall refuses
    ''' it, as it does for a user who is not an administrator.
    ''' </summary>
    Public Shared Function AddApp(ByVal Name As String, ByVal Description As String, ByVal Path As String) As Boolean
        Try
            Dim Policy As Object = CreateObject("HNetCfg.FwPolicy2")
            Dim Rule As Object = CreateObject("HNetCfg.FWRule")
            Rule.Name = Name
            Rule.Description = Description
            Rule.ApplicationName = Path
            Rule.Direction = NET_FW_RULE_DIR_IN
            Rule.Action = NET_FW_ACTION_ALLOW
            Rule.Enabled = True
            Policy.Rules.Add(Rule)
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function
End Class
