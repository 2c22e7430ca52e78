' Tank placement and quantity choice codes, both numbered from one.
Namespace HOPN
    Public Enum TankType
        InTheBasement = 1
        BuriedInGround = 2
    End Enum

    Public Enum QuantityType
        FillTank = 1
        AccurateQuantitative = 2
    End Enum
End Namespace
