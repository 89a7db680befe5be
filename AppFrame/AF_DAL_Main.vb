''' <summary>
''' Defines the data connection kinds, with zero meaning none chosen.
''' </summary>
Module AF_DAL_Main
    Friend Enum DA_ConnectionTypes
        DA_CT_NotSet = 0
        DA_CT_SQL = 1
        DA_CT_OLEDB = 2
    End Enum
 
End Module
