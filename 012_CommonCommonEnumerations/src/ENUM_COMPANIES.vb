''' <summary>
''' The company whose conventions a CSV file follows (oCSVSettings.Firma, My.Settings.SelectedFirma).
''' None is 0, the value of an unset setting.
''' </summary>
Public Enum ENUM_COMPANIES
    None = 0
    FA_BIMOBJECT
    BMW
    IXVIVAN
    IXVIVAN_IPM
    IXVIVAN_IPP
    [OPTIONAL]
    Seat
    Teltara
    [This]
    VA
    VW
    VW_Do_GP12
    VW_Do_MPF
    Valvivia
    eDorlatorSyvatec
    eLMRalrovikMelbedor
    eMAN
    eMAX
    eMDordator
    eVW
    eZallevia
    ennGarvaTro
End Enum
