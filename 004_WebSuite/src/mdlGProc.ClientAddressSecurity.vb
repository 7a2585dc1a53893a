' Security names the client address screen (Client_ChangeClientAddress) checks its rights by:
' gf_GetSingleSecuritySetting(module, flag, flag count) of the client module.
Partial Module mdlGProc

    ''' <summary>Flags of the client module string: 01. Allow Read, 02. Allow Update (writing and
    ''' modifying an address both take the update right, as Client_Edit's address link does).</summary>
    Public Enum SecurityAction As Short
        Read = 0
        Write = 1
        Modify = 1
    End Enum

End Module

Partial Public Class SecurityModule
    Public Const Client As Short = MAIN_CLIENT
End Class

Partial Public Class Security
    ''' <summary>Number of client module flags read for the address screen's rights (16, as
    ''' Client_Edit reads them).</summary>
    Public Enum ChangeClientAddressEnum As Short
        ReadClients = 16
        EditClients = 16
    End Enum
End Class
