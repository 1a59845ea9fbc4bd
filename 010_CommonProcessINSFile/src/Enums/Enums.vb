' The enumerations of the feature model. Where callers name one value in several spellings, all are members
' with the same value (e.g. ENUM_SCHRITT.SCHRITT_3 = Schritt3 = Schritt_03 = step 3).
Partial Public Module ProcessINSFile

    ''' <summary>The VW measuring principle (Messprinzip) of a feature.</summary>
    Public Enum ENUM_VWMP
        ''' <summary>
        ''' No values are given, so UNKNOWN is 0 and each member is one more than the member above
        ''' it. The number inside a name is not its value: counting down from UNKNOWN = 0 gives
        ''' Mp_NL6 = 30 and VWMP_001_JustageVorVWM_0SHP_1Hits_A = 31. Inserting or moving a member
        ''' changes the value of every member below it, which matters wherever the value is stored
        ''' or cast.
        ''' </summary>
        UNKNOWN
        CB
        CK
        CKInnen
        DH
        DK
        DKInnen
        EH
        EK
        EKInnen
        GB
        GK
        GKInnen
        HB
        HK
        HKInnen
        IK
        IKInnen
        INTERSECTION_OUTERBORDER_LEFT
        INTERSECTION_OUTERBORDER_RIGHT
        INTERSECTION_SLOT_1SIDES
        INTERSECTION_SLOT_1SIDES_LEFT
        INTERSECTION_SLOT_1SIDES_RIGHT
        INTERSECTION_SLOT_2SIDES
        INTERSECTION_SLOT_2SIDES_BACKSIDE
        INTERSECTION_SLOT_2SIDES_FRONTSIDE
        INTERSECTION_SLOT_3SIDES
        INTERSECTION_SLOT_4SIDES
        Mp_HS
        Mp_NHZ1
        Mp_NL6
        VWMP_001_JustageVorVWM_0SHP_1Hits_A
        VWMP_002_App_OhneAuswerten
        VWMP_003_JustageVorVWM_1SHP_0Hits
        VWMP_004_Langloch_A
        VWMP_005_JustageVorVWM_1SHP_2Hits_A
        VWMP_006_Kegelsenkung_A
        VWMP_007_Kegelsenkung
        VWMP_008_Zylindersenkung_A
        VWMP_009_JustageVorVWM_1SHP_3Hits_A
        VWMP_010_Senkkreis_A
        VWMP_011_JustageVorVWM_1SHP_4Hits_A
        VWMP_012_JustageVorVWM_2SHP_0Hits
        VWMP_013_JustageVorVWM_2SHP_1Hits
        VWMP_014_Gewindebohrung_A
        VWMP_016_JustageVorVWM_2SHP_2Hits
        VWMP_017_JustageVorVWM_3SHP_0Hits
        VWMP_018_App_OhneAuswerten_OhneRotation
        VWMP_019_Schweissmutter_A
        VWMP_020_JustageVorVWM_3SHP_1Hits
        VWMP_021_JustageVorVWM_3SHP_2Hits
        VWMP_023_JustageVorVWM_2SHP_LD
        VWMP_024_JustageVorVWM_2SHP_MH
        VWMP_CA
        VWMP_EG
        VWMP_GA
        VWMP_HA
        VWMP_IG
        VWMP_LE
        VWMP_LG
        eAkustikblech
        eAkustikblechAlternativ
        eAussenhautKante
        eAussenhautKanteAV
        eAußenhautKleinZier
        eAußenhautKleinZierAssembQS
        eEckpunkt
        eEckpunktAssembQS
        eEinzelpunkt
        eEinzelpunktAssembQS
        eGlasSchlitzlochmitte
        eGlasSchlitzlochmitteAVNoLT
        eGlasSchlitzlochmitteAssembQS
        eKlebespalt
        eKleinzier
        eLochmitte
        eLochmitteAssembQS
        eRadienauslauf
        eRadienauslaufAssembQS
        eRahmenAußenkante
        eSchlitzlochmitte
        eSchlitzlochmitteAVNoLT
        eSchlitzlochmitteAssembQS
    End Enum

    ''' <summary>The step of a VW 10126 measuring principle; the value is the step number.</summary>
    Public Enum ENUM_SCHRITT
        ''' <summary>
        ''' No member has the value 0, so an unset ENUM_SCHRITT has no name. Steps without a member,
        ''' such as 2 or 20, can still be held through a cast, but they have no name either.
        ''' </summary>
        SCHRITT_1 = 1
        ''' <summary>
        ''' Aliases share the value of the member above them, so they compare equal. For a shared
        ''' value, .NET does not define which of the names ToString returns.
        ''' </summary>
        Schritt1 = 1
        SCHRITT_3 = 3
        Schritt3 = 3
        Schritt_03 = 3
        eSchritt4 = 4
        eSchritt5 = 5
        SCHRITT_16 = 16
        Schritt_17 = 17
        SCHRITT_18 = 18
        SCHRITT_19 = 19
        SCHRITT_21 = 21
        SCHRITT_22 = 22
        SCHRITT_23 = 23
        Schritt_24 = 24
        SCHRITT_25 = 25
        Schritt_26 = 26
        Schritt_27 = 27
        Schritt28 = 28
        Schritt_28 = 28
        Schr_29_Messung_der_Langloecher = 29
        Schritt29 = 29
        Schritt_29 = 29
        SCHRITT_30 = 30
        Schritt30 = 30
        Schritt31 = 31
        Schritt32 = 32
        Schritt33 = 33
        Schritt34 = 34
        Schritt35 = 35
        Schritt_35 = 35
        Schritt36 = 36
        Schritt_36 = 36
        SCHRITT_37 = 37
        Schritt37 = 37
        Schritt38 = 38
        Schritt_38 = 38
        Schritt39 = 39
        Schritt_39 = 39
        Schritt40 = 40
        Schritt_40 = 40
        Schritt41 = 41
        Schritt_41 = 41
        Schritt42 = 42
        Schritt_42 = 42
        Schritt43 = 43
        Schritt_43 = 43
        Schritt_44 = 44
        Schritt51 = 51
        Schritt52 = 52
        Schritt53 = 53
        Schritt54 = 54
        Schritt55 = 55
        Schritt56 = 56
        Schritt57 = 57
        Schritt58 = 58
        Schritt59 = 59
        Schritt60 = 60
        Schritt61 = 61
        Schritt62 = 62
        Schritt63 = 63
        Schritt64 = 64
        Schritt66 = 66
    End Enum

    ''' <summary>Where an avoidance move is written around a feature.</summary>
    Public Enum ENUM_AUTOMOVE
        ''' <summary>
        ''' None = 0 is also the value of an unset variable.
        ''' </summary>
        None = 0
        BeforeStart = 1
        ''' <summary>
        ''' CABEFORE has the same value as BeforeStart, and CAAFTER the same as AfterEnd, so a test
        ''' against either name matches both.
        ''' </summary>
        CABEFORE = 1
        AfterEnd = 2
        CAAFTER = 2
        BeforeLaseCutAfterStart = 3
    End Enum

    ''' <summary>The arm a command is written for (the command tree, Common.PCDCommandsMVVM, names ARM_MASTER/ARM_SLAVE; the writers, Common.WriteToPCD, arm1/arm2/Slave).</summary>
    Public Enum ENUM_ARMASSIGNMENT
        ''' <summary>
        ''' No member is 0, so an unset ENUM_ARMASSIGNMENT matches none of the names. ARM_MASTER
        ''' equals arm1, and ARM_SLAVE and Slave equal arm2.
        ''' </summary>
        arm1 = 1
        ARM_MASTER = 1
        arm2 = 2
        ARM_SLAVE = 2
        Slave = 2
    End Enum

    Public Enum ENUM_JANEIN
        ''' <summary>
        ''' NEIN is 0, so an unset value reads as NEIN.
        ''' </summary>
        NEIN = 0
        JA = 1
    End Enum

    ''' <summary>The kind of a standard part (Normteil).</summary>
    Public Enum NORMTEILTYP
        ''' <summary>
        ''' No values are given: Schaft is 0, and each member counts one up, so vdaSPS is 4.
        ''' </summary>
        Schaft
        Gewindeteil
        Gewindestift
        Senkschraube
        vdaSPS
    End Enum

End Module
