' Configures this cash drawer object for one till model and reports whether that model is handled.
' It records the application path, the till model and a clone of the current clerk, and clears the
' driver flags and bit state. A Select Case then fills per-drawer settings for the model, either
' port settings or serial command strings. Port settings are fire bit masks, closed-status bit
' masks, output and input port addresses held as hex strings, reset values, a fire delay and
' driver choices. When drawer 1 is marked as needing the port driver on a 64-bit OS, it probes the
' InpOut driver, trying one entry point and then a fallback. The settings stay in class members
' shared across the partial class, and the returned result carries the supported flag, the error
' flag, the error text and any required port driver.
Option Explicit On
Option Strict On

Imports EposDatabase

Partial Public Class cCashDraw2
  ''' <summary>
  ''' Fills the drawer settings for eTillType and returns a new result object. The clerk is passed
  ''' ByRef, but only the object returned by its Clone method is stored, not the caller's reference.
  ''' szAppPath and eTillType are stored unchanged. m_bSupported is set True only by the port-driven
  ''' cases below. The serial-command cases, the None, Opos, Printer, Serial and Usb cases and Case
  ''' Else never set it. An unknown model sets m_bError and "Not Supported", and the 64-bit driver
  ''' probe can also set m_bError, even for a supported model.
  ''' </summary>
  Public Function InitCashDrawer(ByVal szAppPath As String, ByVal eTillType As cECRRec.eTillModels, ByRef objCurrentClerk As cClerkRec) As cInitCashDrawerResult
    Dim objInitCashDrawerResult As cInitCashDrawerResult

    ' The error text starts empty so callers can test its length. Unless a branch below sets them,
    ' the result's other fields keep whatever values a new cInitCashDrawerResult starts with.
    objInitCashDrawerResult = New cInitCashDrawerResult
    objInitCashDrawerResult.m_szError = String.Empty

    m_szAppPath = szAppPath
    m_eTillModel = eTillType
    ' With no clerk passed in, m_objCurrentClerk is left as it was before this call rather than
    ' cleared.
    If objCurrentClerk IsNot Nothing Then
      m_objCurrentClerk = CType(objCurrentClerk.Clone, cClerkRec)
    End If
    ' Both driver selections go back to their off values before the Select Case. A model that
    ' needs Inpout32 or a WinBond version must set it again in its own case, so a setting from an
    ' earlier call for another model does not carry over.
    UseInpout32Driver = False
    UseWinbondDriver = eWinBondVer.eNone
    ' ResetBits runs before any case adds bits, so every AddBit call below is applied after it.
    ResetBits()

    ' The cases fall into three kinds. Port-driven models fill FireDrawerBits, DrawerClosedBits,
    ' the addresses and SetSupportsPortDriver, and set m_bSupported. Serial models (Indukey,
    ' AnyTill, eFusion, AllScreens, MVCATC2, CitizenPD40) only store command strings. The None,
    ' Opos, Printer, Serial and Usb drawer models set nothing and raise no error.
    Select Case eTillType
      Case cECRRec.eTillModels.NCRCommanderPlus
        '3. NCR Commander Plus (Model 4)
        '      - Standard PC Drawer and a TM-U220 Printer, this printer now has its own Cash Drawer connection, and can be set to fire the same or seperate Drawer's (there are two connections) set by the dip switches
        '      - Fire Bit 4 on Drawer Status register 40B9
        '      - If Bit 3 on Drawer Status register 40B9 is set then the Drawer is closed (Drawer 1)
        With FireDrawerBits(1)
          ' Every fire bit in this method passes True as the second AddBit argument. False appears
          ' only on some closed-status bits (TokyIntegra, ITLTorodd, ITLZeus, ITLPolar).
          .AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        End With
        ' Drawer 1's closed status is read from bit 3, whose value is 4, while the fire uses bit
        ' 4, whose value is 8, on the same register.
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        ' Addresses are passed as hex text, not numbers. Here the output address and the input
        ' address are the same register.
        SetDrawOutPutAddress(1, "40b9")
        DrawInPutAddress = "40b9"
        ' Reset value 0 with SendResetDrawerValue True. Most port-driven models below repeat this
        ' pair and the DelayOnDrawerFire value of 250.
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        ' Setting the drawer 1 port-driver flag is what makes the 64-bit driver probe after the
        ' Select Case run.
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.Aurora
        '4. Aurora (Model 7)
        '      - Standard PC Drawer Port
        '      - Fire Bit 8 on Drawer Status register 404D
        '      this drawer which has a built in 6 sec circuit to close automatically (unless bounced )
        With FireDrawerBits(1)
          ' Aurora fires on bit 8 (value 128) and reads closed on bit 5 (value 16). Unlike
          ' Commander Plus, it writes to 404d but reads from 404a.
          .AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        End With
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        SetDrawOutPutAddress(1, "404d")
        DrawInPutAddress = "404a"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.AuroraS
        '5. Aurora-S (Model 8)
        '      - Standard PC Drawer Port
        '      - Fire Bit 2 on Drawer Status register 40B9
        With FireDrawerBits(1)
          ' Aurora-S uses the same 40b9 register and closed bit 3 as Commander Plus, but fires on
          ' bit 2 (value 2) instead of bit 4.
          .AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        End With
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        SetDrawOutPutAddress(1, "40b9")
        DrawInPutAddress = "40b9"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.NCR_Indukey
        'The Indukey machine has two Cash Drawers
        'poperly manually fire the drawers via a serial connection.
        SerialSendCommandPort1 = "/023" 'Drawer one
        SerialSendCommandPort2 = "/007" 'Drawer two
      Case cECRRec.eTillModels.NCR_AnyTill
        'The eFusion and AnyTill machine has two Cash Drawers additionaly a third port with 6 motor control lines
        'poperly manually fire the drawers via a serial connection.
        SerialSendCommandPort1 = "/027/112/048/050/200" '3000,10 'Drawer one
        SerialSendCommandPort2 = "/027/112/049/050/200" '3100,10 'Drawer two
      Case cECRRec.eTillModels.NCR_eFusion
        'The eFusion and AnyTill machine has two Cash Drawers additionaly a third port with 6 motor control lines
        'poperly manually fire the drawers via a serial connection.
        SerialSendCommandPort1 = "/027/112/048/050/200" '3000,10 'Drawer one
        SerialSendCommandPort2 = "/027/112/049/050/200" '3100,10 'Drawer two
      Case cECRRec.eTillModels.NCRAllScreens
        ' Only a drawer one command is stored for AllScreens. No second-port string is assigned in
        ' this case.
        SerialSendCommandPort1 = "/027/112/000/060/255" 'Drawer one

      Case cECRRec.eTillModels.NCRRealPOS45
        ' Four bits make up the drawer 1 fire mask. Taken together they are 1 + 16 + 64 + 128 =
        ' 209 (&HD1). The reset value &HD9 is 217, which is that mask plus bit 4 (8).
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        SetDrawOutPutAddress(1, "50e")
        DrawInPutAddress = "53a"
        ResetDrawerValue = &HD9
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250

        ' RealPOS45 is one of the models that turns on Inpout32 and selects WinBond version 2.
        SetSupportsPortDriver(1, True)
        UseInpout32Driver = True
        UseWinbondDriver = eWinBondVer.eV2
        objInitCashDrawerResult.m_bSupported = True

      ' RealPOS40 is set up exactly like RealPOS45: the same masks, addresses, reset value and
      ' drivers.
      Case cECRRec.eTillModels.NCRRealPOS40
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        SetDrawOutPutAddress(1, "50e")
        DrawInPutAddress = "53a"
        ResetDrawerValue = &HD9
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        UseInpout32Driver = True
        UseWinbondDriver = eWinBondVer.eV2
        objInitCashDrawerResult.m_bSupported = True
      ' Venus960 uses WinBond version 1 and queues two WinBond command pairs. They are added in
      ' the order shown, after the rest of this model's settings.
      Case cECRRec.eTillModels.EastrontVenus960
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        SetDrawOutPutAddress(1, "2f")
        DrawInPutAddress = "2f"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        UseInpout32Driver = True
        UseWinbondDriver = eWinBondVer.eV1
        objInitCashDrawerResult.m_bSupported = True
        AddWinBondCommand(&H2A, &HFC)
        AddWinBondCommand(&HF0, &HFC)
      Case cECRRec.eTillModels.NCRRealPOS30
        ' RealPOS30 shares the 50e/53a addresses of RealPOS40/45 but fires a single bit (value 8)
        ' with reset value 0. It sets no WinBond version, so the eNone from the top of the method
        ' stands.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        SetDrawOutPutAddress(1, "50e")
        DrawInPutAddress = "53a"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        UseInpout32Driver = True
        objInitCashDrawerResult.m_bSupported = True
      ' Venus960V2 writes no reset value (SendResetDrawerValue False) and brackets each fire with
      ' a decimal value of 128 set before and after. The fire masks are 128 + 1 = 129 for drawer 1
      ' and 128 + 2 = 130 for drawer 2, so bit 8 stays the same across the fire and only the low
      ' bit picks the drawer.
      Case cECRRec.eTillModels.EastrontVenus960V2
        UseWinbondDriver = eWinBondVer.eNone
        SendResetDrawerValue = False
        SetBeforeFireDecimalValue(1, 128)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        SetAfterFireDecimalValue(1, 128)
        SetBeforeFireDecimalValue(2, 128)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        SetAfterFireDecimalValue(2, 128)

        ' The closed masks follow the same pattern: 64 + 1 = 65 for drawer 1 and 64 + 2 = 66 for
        ' drawer 2.
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        ' Both drawers write to and read from the one 5a8 register, so the drawers are told apart
        ' only by their bits.
        SetDrawOutPutAddress(1, "5a8")
        SetDrawOutPutAddress(2, "5a8")
        DrawInPutAddress = "5a8"
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        UseInpout32Driver = True
        objInitCashDrawerResult.m_bSupported = True
      ' PoYang swaps the low bits between drawers: drawer 1 fires and reads on bit 2 (value 2),
      ' drawer 2 on bit 1 (value 1). It writes to 48f and reads from 2f.
      Case cECRRec.eTillModels.EastrontPoYang
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        SetDrawOutPutAddress(1, "48f")
        SetDrawOutPutAddress(2, "48f")
        DrawInPutAddress = "2f"
        ResetDrawerValue = 0
        ' No reset value is sent for this model, and the previous-value option is explicitly off.
        SendResetDrawerValue = False
        ResetDrawerValueIsPreviousValue = False
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        UseInpout32Driver = True
        UseWinbondDriver = eWinBondVer.eV1
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.PoYang2000
        ' All eight bits are added, so the drawer 1 fire mask covers every bit of the byte:
        ' 1+2+4+8+16+32+64+128 = 255.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        SetDrawOutPutAddress(1, "2f")
        DrawInPutAddress = "2f"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        ResetDrawerValueIsPreviousValue = False
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        UseInpout32Driver = True
        UseWinbondDriver = eWinBondVer.eV1
        objInitCashDrawerResult.m_bSupported = True
        ' The first argument, 47, is &H2F, the same number as the "2f" address string used for
        ' this model's output and input.
        AddWinBondCommand(47, 7)
      Case cECRRec.eTillModels.jFiveDMini
        ' jFiveDMini's fire masks are 128 + 64 = 192 for drawer 1 and 128 for drawer 2. Only
        ' drawer 1 is given an output address and a closed bit here.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        SetDrawOutPutAddress(1, "a05")
        DrawInPutAddress = "a05"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        ResetDrawerValueIsPreviousValue = False
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        UseInpout32Driver = True
        UseWinbondDriver = eWinBondVer.eNone
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.i4430
        ' i4430 writes to a04 but reads drawer status from a05, the same input register as
        ' jFiveDMini.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        SetDrawOutPutAddress(1, "a04")
        DrawInPutAddress = "a05"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        ResetDrawerValueIsPreviousValue = False
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        UseInpout32Driver = True
        UseWinbondDriver = eWinBondVer.eNone
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.SynCash
        ' SynCash's drawer 1 mask is 1 + 2 + 4 + 128 = 135 and drawer 2's is 1 + 2 + 4 + 16 + 128
        ' = 151. Both write to 593 and read status from 592.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True) 'TM-U295
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit8_128, True)

        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True) 'TM-U100
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True) 'TM-U200
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        'First one TMU-M280-B11 and second is PD-1600-C1 (has two coin drawers)
        SetDrawOutPutAddress(1, "593")
        SetDrawOutPutAddress(2, "593")
        DrawInPutAddress = "592"
        ResetDrawerValue = 0
        ' SynCash sends no reset value. Its delay of 620 is longer than the 250 most models use.
        SendResetDrawerValue = False
        'This value is used to get status after fire
        ValueToSendToGetStatus = &H30 '48
        DelayOnDrawerFire = 620
        ' SynCash does not enable Inpout32 or a WinBond version, so both keep the off values set
        ' at the top of the method.
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.MagicTouchnSync
        ' MagicTouchnSync is the only model here with a third drawer. The masks are 1 + 2 + 64 =
        ' 67 (drawer 1, at A23), 2 + 4 + 8 + 32 + 128 = 174 (drawer 2, at A20) and 1 + 2 + 128 =
        ' 131 (drawer 3, at A23). All closed bits are read from A20.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)

        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit8_128, True)

        FireDrawerBits(3).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(3).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(3).AddBit(cBitMask.cBit.eBit.eBit8_128, True)

        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(3).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        SetDrawOutPutAddress(1, "A23")
        SetDrawOutPutAddress(2, "A20")
        SetDrawOutPutAddress(3, "A23")
        DrawInPutAddress = "A20"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        ' MagicTouchnSync is the only model in this method that sets
        ' ResetDrawerValueIsPreviousValue to True. Its delay of 10 is also the shortest here.
        ResetDrawerValueIsPreviousValue = True
        DelayOnDrawerFire = 10
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        SetSupportsPortDriver(3, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTPos
        ' IBTPos drawer 1 fires on value 4 and drawer 2 on value 2. Both drawers report closed on
        ' the same bit 5 (value 16) of register 4B8.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)

        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit5_016, True)

        SetDrawOutPutAddress(1, "4B8")
        SetDrawOutPutAddress(2, "4B8")
        DrawInPutAddress = "4B8"

        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250

        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTAla 'Alacom
        ' IBTAla, IBTQTGS, IBTAlaV2, IBTAlaV3 and IBTAlaV4 are set up identically: a fire mask of
        ' 8 + 4 = 12 and a closed bit of 64, both on 48C.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        SetDrawOutPutAddress(1, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTQTGS
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        SetDrawOutPutAddress(1, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTEdge
        ' IBTEdge, IBTEdgePlus and IBTEdgeLite share this setup: fire value 16 and closed value 8
        ' on 482. The V2 to V4 Edge cases further down add Read255IsFaulty = True.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        SetDrawOutPutAddress(1, "482")
        DrawInPutAddress = "482"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTEdgePlus
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        SetDrawOutPutAddress(1, "482")
        DrawInPutAddress = "482"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTSuperIO
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        ' IBTSuperIO's addresses are eight hex digits long, unlike the short port addresses of the
        ' other models. A drawer 2 output address is stored, but no drawer 2 bits or port-driver
        ' flag are set.
        SetDrawOutPutAddress(1, "FDAE0670")
        SetDrawOutPutAddress(2, "FDAE0660")
        DrawInPutAddress = "FDAE0500"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
        ' IBTSuperIO selects WinBond version 3 but does not turn on Inpout32.
        UseWinbondDriver = eWinBondVer.eV3
      Case cECRRec.eTillModels.EastrontVenus960V3
        ' Venus960V3 repeats the Venus960V2 masks, decimal values and addresses. The only
        ' difference is that it selects WinBond version 3 instead of none.
        UseWinbondDriver = eWinBondVer.eV3
        SendResetDrawerValue = False
        SetBeforeFireDecimalValue(1, 128)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        SetAfterFireDecimalValue(1, 128)
        SetBeforeFireDecimalValue(2, 128)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        SetAfterFireDecimalValue(2, 128)

        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        SetDrawOutPutAddress(1, "5a8")
        SetDrawOutPutAddress(2, "5a8")
        DrawInPutAddress = "5a8"
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        UseInpout32Driver = True
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTMini
        ' IBTMini uses the 48C register like the IBTAla family, but fires on value 2 and reads
        ' closed on value 32.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        SetDrawOutPutAddress(1, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTAlaV2
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        SetDrawOutPutAddress(1, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTAlaV3
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        SetDrawOutPutAddress(1, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTAlaV4
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        SetDrawOutPutAddress(1, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTEdgeLite
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        SetDrawOutPutAddress(1, "482")
        DrawInPutAddress = "482"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.TokyIntegra
        ' Drawer 1 gets every bit except bit 7: 255 - 64 = 191. Drawer 2 further down gets every
        ' bit except bit 8: 255 - 128 = 127.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit8_128, True)

        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit7_064, True)

        ' Both TokyIntegra drawers read closed status from bit 5 (value 16) with False as the
        ' second argument, unlike the True used by most models.
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, False)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit5_016, False)
        ' Only drawer 1's output address is set. Status is read from 548.
        SetDrawOutPutAddress(1, "50c") 'Or 54a does not work in window 7
        DrawInPutAddress = "548"
        ' &HC0 is 192, the sum of bit 7 (64) and bit 8 (128).
        ResetDrawerValue = &HC0 'i.e. 11000000
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.AdvancedRetailBlue
        'Fire /Close Drawer 1 = Bit 5
        'Fire /Close Drawer 2 = Bit 6
        'Drawer's has to be closed but the sensor is not great, so if it is open then the FireDrawer will not work so do not read the Close Status
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        ' AdvancedRetailBlue fires on 16 and 32 at address 280 and reads closed on 1 and 2 at 281,
        ' the next address up.
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        SetDrawOutPutAddress(1, "280")
        SetDrawOutPutAddress(2, "280")
        DrawInPutAddress = "281"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.ITLTorodd
        ' ITLTorodd fires drawer 1 on 64 and drawer 2 on 128. Its closed bits (1 and 2) pass
        ' False. It writes to 44D and reads from 449.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, False)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, False)
        SetDrawOutPutAddress(1, "44D")
        SetDrawOutPutAddress(2, "44D")
        DrawInPutAddress = "449"
        Read255IsFaulty = True
        ' 48 is 16 + 32, that is, bits 5 and 6 set.
        ResetDrawerValue = 48
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.ITLZeus
        ' ITLZeus fires on 16 and 32 and reads closed on 128 and 1 with False. It writes to 48D
        ' and reads from 48C.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit8_128, False)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit1_001, False)
        SetDrawOutPutAddress(1, "48D")
        SetDrawOutPutAddress(2, "48D")
        DrawInPutAddress = "48C"
        Read255IsFaulty = True
        ' 6 is 2 + 4, that is, bits 2 and 3 set.
        ResetDrawerValue = 6
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.ITLPolar
        ' ITLPolar's settings are identical to ITLTorodd's.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, False)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, False)
        SetDrawOutPutAddress(1, "44D")
        SetDrawOutPutAddress(2, "44D")
        DrawInPutAddress = "449"
        Read255IsFaulty = True
        ResetDrawerValue = 48
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.ITLUCiTouchV2
        ' Both ITLUCiTouchV2 drawers read closed status from the same bit 1 on A22.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        SetDrawOutPutAddress(1, "A22")
        SetDrawOutPutAddress(2, "A22")
        DrawInPutAddress = "A22"
        Read255IsFaulty = True
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTEdgeV2
        ' IBTEdgeV2, V3 and V4 repeat the IBTEdge fire and closed bits on 482, each with
        ' Read255IsFaulty set True.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        SetDrawOutPutAddress(1, "482")
        DrawInPutAddress = "482"
        Read255IsFaulty = True
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTEdgeV3
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        SetDrawOutPutAddress(1, "482")
        DrawInPutAddress = "482"
        Read255IsFaulty = True
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.IBTEdgeV4
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        SetDrawOutPutAddress(1, "482")
        DrawInPutAddress = "482"
        Read255IsFaulty = True
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.ITLUCiTouch
        ' ITLUCiTouch uses A24 and fires on 64 and 128. Both drawers read closed status from bit
        ' 1.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit8_128, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        SetDrawOutPutAddress(1, "A24")
        SetDrawOutPutAddress(2, "A24")
        DrawInPutAddress = "A24"
        Read255IsFaulty = True
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True

      Case cECRRec.eTillModels.DrinkWorksDigit
        ' DrinkWorksDigit fires on 1 and 4 and reads closed on 16 and 32, all on 4B8.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit5_016, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        SetDrawOutPutAddress(1, "4B8")
        SetDrawOutPutAddress(2, "4B8")
        DrawInPutAddress = "4B8"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.Citizen429
        ' Citizen429, OliveBug, Telnet and PCPosDragon are set up identically. Both drawers fire
        ' on the same value 4 at 48C, and closed is read on 64 for drawer 1 and 32 for drawer 2.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        SetDrawOutPutAddress(1, "48C")
        SetDrawOutPutAddress(2, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.OliveBug
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        SetDrawOutPutAddress(1, "48C")
        SetDrawOutPutAddress(2, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.Telnet
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        SetDrawOutPutAddress(1, "48C")
        SetDrawOutPutAddress(2, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.Simco
        ' Simco differs from that group: drawer 2 fires on 8, and both drawers read closed on the
        ' same value 64.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit4_008, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        SetDrawOutPutAddress(1, "48C")
        SetDrawOutPutAddress(2, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.PCPosDragon
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit6_032, True)
        SetDrawOutPutAddress(1, "48C")
        SetDrawOutPutAddress(2, "48C")
        DrawInPutAddress = "48C"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250

        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.NCR_iGo
        ' NCR_iGo writes to 200 and reads closed status on bits 1 and 2 from 201.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        SetDrawOutPutAddress(1, "200")
        SetDrawOutPutAddress(2, "200")
        DrawInPutAddress = "201"
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.MVCATC2
        'This a relay pulses the drawer.
        SerialSendCommandPort1 = "/007" 'Drawer one
        'This a relay pulses the drawer.
        SerialSendCommandPort2 = "/027/007" 'Drawer two
        'Till 1 is getting status Code
        SerialDrawClosedCommandPort1 = "/006" 'Drawer one
      Case cECRRec.eTillModels.CitizenPD40
        'It has two connectors (25 and 9 pin), the 9 pin only has one bit = /02 and is bi polar which cannot be driven from the DB9 ports, so a manual circuit was made and we tapped the line into the PCB
        'The 25 pin Bit 10 = /512 = /002 is the same as our standard for till 1, the other 7 bits are for drawer 2 are on the board inputs of /010 /004 /050 /100
        'They are also BiPolar, so we use our modified winbond board to drive these, the addresses are
        '/010 - /203, 11110  '/004 - /202, 11101
        '/050 - /205, 11001  '/100 - /206, 11010
        '/002 - /207, 10001
        SerialSendCommandPort1 = "/027/112/048/050/100"
      Case cECRRec.eTillModels.AurorasScanners
        ' AurorasScanners, V2 and V3 are set up identically. The drawer 1 fire mask is 1 + 2 = 3
        ' and drawer 2's is 4, written to E7. Closed bits 1 and 64 are read from 2F. They use the
        ' eWatchDog1 WinBond setting without Inpout32.
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        SetDrawOutPutAddress(1, "E7")
        SetDrawOutPutAddress(2, "E7")
        DrawInPutAddress = "2F"
        Read255IsFaulty = False
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        UseWinbondDriver = eWinBondVer.eWatchDog1
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.AurorasScannersV2
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        SetDrawOutPutAddress(1, "E7")
        SetDrawOutPutAddress(2, "E7")
        DrawInPutAddress = "2F"
        Read255IsFaulty = False
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        UseWinbondDriver = eWinBondVer.eWatchDog1
        objInitCashDrawerResult.m_bSupported = True
      Case cECRRec.eTillModels.AurorasScannersV3
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        FireDrawerBits(1).AddBit(cBitMask.cBit.eBit.eBit2_002, True)
        FireDrawerBits(2).AddBit(cBitMask.cBit.eBit.eBit3_004, True)
        DrawerClosedBits(1).AddBit(cBitMask.cBit.eBit.eBit1_001, True)
        DrawerClosedBits(2).AddBit(cBitMask.cBit.eBit.eBit7_064, True)
        SetDrawOutPutAddress(1, "E7")
        SetDrawOutPutAddress(2, "E7")
        DrawInPutAddress = "2F"
        Read255IsFaulty = False
        ResetDrawerValue = 0
        SendResetDrawerValue = True
        DelayOnDrawerFire = 250
        SetSupportsPortDriver(1, True)
        SetSupportsPortDriver(2, True)
        UseWinbondDriver = eWinBondVer.eWatchDog1
        objInitCashDrawerResult.m_bSupported = True
      ' The None, Opos, Printer, Serial and Usb drawer models set nothing here and return with no
      ' error and m_bSupported unset.
      Case cECRRec.eTillModels.None
      Case cECRRec.eTillModels.OposDrawer
      Case cECRRec.eTillModels.PrinterDrawer
      Case cECRRec.eTillModels.SerialDrawer
      Case cECRRec.eTillModels.UsbDrawer
      ' Any model not listed above is reported as an error with the text "Not Supported", and no
      ' drawer settings are made for it.
      Case Else
        objInitCashDrawerResult.m_bError = True
        objInitCashDrawerResult.m_szError = "Not Supported"
    End Select

    '######################################
    'This is looking for a 64 bit driver
    '######################################
    Dim nResult As UInt32

    ' The probe depends only on the drawer 1 flag. A model that flags drawers 2 or 3 but not
    ' drawer 1 skips it.
    If SupportsPortDriver(1) = True Then
      ' On a 32-bit OS nothing in this block runs, so no driver error can be raised there.
      If NativeMethods.Is64BitOperatingSystem = True Then
        Dim szErr As String = String.Empty
        Dim szErrDesc As String = String.Empty

        Try
          ' The first entry point is tried first. An exception is captured as text instead of
          ' being thrown to the caller.
          nResult = NativeMethods.Win64.IsInpOutDriverOpen
        Catch ex As Exception
          szErr = ex.Message
        End Try

        ' The x64 entry point is tried only when the first call threw. If the first call returns
        ' normally, even with 0, there is no fallback.
        If szErr.Length > 0 Then
          Try
            nResult = NativeMethods.Win64.IsInpOutDriverOpen_x64
          Catch ex As Exception
            szErrDesc = ex.Message
            nResult = 0
          End Try

          ' m_bX64 is set only through a non-zero fallback result. It is never set back to False
          ' here, so a value from an earlier call stays.
          If nResult <> 0 Then
            m_bX64 = True
          End If
          ' When the fallback also throws, the result reports its message and marks the 64-bit
          ' port driver as required.
          If szErrDesc.Length > 0 Then
            objInitCashDrawerResult.m_bError = True
            objInitCashDrawerResult.m_szError = "64Bit Driver Not Loaded: " & szErrDesc
            objInitCashDrawerResult.m_ePortDriverRequired = ePortDriver.e64Bit
          End If
        End If

        ' A zero result without an earlier error becomes an error. For example, if the first call
        ' returns 0, the text is "nResult: 0". The same happens if the first call throws and the
        ' fallback returns 0 without throwing. A fallback exception already set the error above,
        ' so this branch is skipped then.
        If nResult = 0 AndAlso objInitCashDrawerResult.m_bError = False Then
          objInitCashDrawerResult.m_bError = True
          objInitCashDrawerResult.m_szError = "nResult: " & nResult
        End If

      End If
    End If

    ' m_bSupported and m_bError are independent, so a supported model can still come back with a
    ' driver error from the probe.
    Return objInitCashDrawerResult
  End Function

End Class
