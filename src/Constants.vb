''' <summary>
''' Holds the shared numeric codes, limits, buffer sizes and ports that the server uses when it
''' talks to switchers, clients, legacy panels and USI connections, and when it sizes its
''' control-panel tables. Nothing here has state or runs code. The only link between members is that
''' some constants are built from others, mainly the matrix channel start offsets, which chain each
''' block's start onto the previous block's count. Changing a count therefore shifts every later
''' offset and total built from it. Many codes share numeric values across groups, so which group a
''' value belongs to depends on the message or field it appears in.
''' </summary>
Module Constants

#Region "Version String"

    Public Const gcVersionInfo As String = "Version 01.03.0001 - 04/21/2022"

#End Region
#Region "SocketWrench Library Key"

    Public Const SocketWrenchLicenseKey As String = "YOUR_SOCKETWRENCH_LICENSE_KEY"

#End Region
#Region "Constants - Misc"

    Public Const gcMAXCLIENTS As Integer = 50
    ''' <summary>
    ''' The port constants are Short, so a port above 32767 would not compile here without changing
    ''' the type.
    ''' </summary>
    Public Const gcIPPORT_GARRETRA As Short = 1250 'GARRETRA TCPIP Port for ClientS to connect to Server
    Public Const gcIPPORT_LEGACY As Short = 1450 'Legacy TCPIP Port for ClientS to connect to Server
    Public Const gcIPPORT_CONSOLE As Short = 1200 'Console TCPIP Port for ClientS to connect to Server

    ''' <summary>
    ''' Separate constant from gcIPPORT_GARRETRA even though both are 1250. Changing either one
    ''' leaves the other unchanged.
    ''' </summary>
    Public Const gcIPPORT_SWITCHER As Short = 1250 'Port for Server to connect to Fore Switcher
    Public Const gcIPADDRESS_SWITCHER As String = "127.0.0.1" 'IP Address of Fore Switcher
    Public Const gcIPPORT_USI As Short = 1350 '(Windows XP version) Port for Server to listen for USI's on 
    Public Const TIMEOUT As Integer = 30 'Switcher connect timeout in seconds

    ''' <summary>
    ''' As a .NET custom numeric format string, "0000" pads to at least four digits and never
    ''' truncates: 7 formats as "0007" and 12345 stays "12345". The three-digit masks below behave
    ''' the same way with three digits.
    ''' </summary>
    Public Const gcNUMMASK As String = "0000" 'For creating Channel Strings
    Public Const gcSYSNUMMASK As String = "000" 'For creating Channel Strings
    Public Const gcTYPENUMMASK As String = "000" 'For creating Channel Strings

    ''' <summary>
    ''' 65536 is exactly 64 KiB. The write limit of 16383 is 2^14 - 1, the same value as
    ''' gcIPPACKETSIZE and gcNOTDEFINED.
    ''' </summary>
    Public Const gcMAXPACKETREAD_SIZE As Integer = 65536
    Public Const gcMAXPACKETWRITE_SIZE As Integer = 16383

    ''' <summary>
    ''' 750000 bytes holds 11 full-size reads of gcMAXPACKETREAD_SIZE, since 750000 / 65536 is about
    ''' 11.4.
    ''' </summary>
    Public Const gcRECEIVEBUFFERSIZE As Integer = 750000
    Public Const gcDECODEBUFFERSIZE As Integer = 750000
    Public Const gcTRANSMITBUFFERSIZE As Integer = 500000


    ''' <summary>
    ''' 65536 is one more than the highest TCP port number (65535). Because it is Integer, it fits
    ''' where the Short port constants above could not hold it.
    ''' </summary>
    Public Const gcMAXIPPORT As Integer = 65536
    Public Const gcUSIRECEIVEBUFFERSIZE As Integer = 50000
    Public Const gcUSIDECODEBUFFERSIZE As Integer = 50000
    Public Const gcIPPACKETSIZE As Short = 16383


    Public Const gcPASSWORDERROR As Short = 3
    Public Const gcPASSWORDTIMEOUT As Short = 30
    Public Const gcALLOWEDMISSES As Integer = 40
    Public Const gcALLOWEDCLIENTMISSES As Integer = 40

    Public Const gcPOLLTIMER As Short = 200

    '-------------------------------------------------------------------------------
    ' Public enumarations

    Public Const gcSWITCHER As Short = 0
    Public Const gcCLIENT As Short = 1
    Public Const gcLEGACY As Short = 2
    Public Const gcUSI As Short = 3
    ''' <summary>
    ''' 99 sits well above the specific connection kinds 0 to 3, so the "all" selector can never
    ''' equal one of them.
    ''' </summary>
    Public Const gcALL As Short = 99
    '-------------------------------------------------------------------------------

    Public Const gcRIOBRAVO As Short = 0
    Public Const gc32KD As Short = 1
    Public Const gcNUCLEUS As Short = 2
    ''' <summary>
    ''' 255 is the largest byte value. gcINVALIDCHANNELTYPE and gcUNKNOWNTYPE share it.
    ''' </summary>
    Public Const GARRETRA_TYPE_UNKNOWN As Short = 255 'Switcher type not yet reported
    ''' <summary>
    ''' 16383 is &amp;H3FFF, the lowest 14 bits set. It fits in a Short.
    ''' </summary>
    Public Const gcNOTDEFINED As Short = 16383
    ''' <summary>
    ''' -49153 is &amp;HFFFF3FFF as a 32-bit Integer. Its low 16 bits equal gcNOTDEFINED
    ''' (&amp;H3FFF) and all upper bits are set. Masking it with &amp;HFFFF therefore yields 16383.
    ''' </summary>
    Public Const gcFULLNOTDEFINED As Integer = -49153
    Public Const gcINVALIDCHANNELTYPE As Integer = 255
#End Region
#Region "Max File Length"
    Public Const gcMaxFileSize As Integer = 2000
#End Region
#Region "Switcher Message bytes"

    '**************************************************************************
    'Switcher Message bytes
    '**************************************************************************
    'Non Log message Bytes (13000)
    Public Const gcSYSTEMINITMSG As Integer = 13000
    'Information bytes (14000)
    Public Const gcSYSTEMINFOMSG As Integer = 14000
    'Error Log Message Bytes (15000)
    Public Const gcSYSTEMERRORMSG As Integer = 15000
    '**************************************************************************

#End Region
#Region "Audio Events"

    ''' <summary>
    ''' Each "P" variant is one more than its base code: gcPOFF 1 against gcOFF 0, gcPSUMON 37
    ''' against gcSUMON 36, gcPSUMOFF 33 against gcSUMOFF 32. gcOPTO_ON (100) and gcOPTO_OFF (96)
    ''' differ by 4.
    ''' </summary>
    Public Const gcOFF As Short = 0
    Public Const gcPOFF As Short = 1

    Public Const gcREPLACE As Short = 4
    Public Const gcCALL As Short = 6
    Public Const gcLISTEN As Short = 7
    Public Const gcPTAKE As Short = 5

    Public Const gcSUMON As Short = 36
    Public Const gcPSUMON As Short = 37

    Public Const gcSUMOFF As Short = 32
    Public Const gcPSUMOFF As Short = 33

    Public Const gcOPTO_ON As Short = 100
    Public Const gcOPTO_OFF As Short = 96


    ''' <summary>
    ''' The gcWITH values are single bits: 128 is bit 7, 512 bit 9, 1024 bit 10 and 2048 bit 11.
    ''' Every audio event code above is below 128, so any of these flags can be ORed onto an event
    ''' without changing it. For example, gcCALL Or gcWITHGAIN gives 6 + 512 = 518, and 518 And 127
    ''' recovers 6.
    ''' </summary>
    Public Const gcWITHAUDIT As Short = 128
    Public Const gcWITHGAIN As Short = 512
    Public Const gcWITHTRANSITION As Short = 1024
    Public Const gcWITHMULTIGAIN As Short = 2048
    ''' <summary>
    ''' Same value as gcWITHTRANSITION and gcUNITYGAIN (1024).
    ''' </summary>
    Public Const BIT10 As Short = 1024

#End Region
#Region "GPIO Configuration"
    '*************************************************************************************
    'GPIO Configuration
    '*************************************************************************************
    Public Const gcLATCH As Short = 68
    ''' <summary>
    ''' All three codes share bit 6 (64). gcLATCH adds bit 2 (64 + 4 = 68) and gcMOMENTARY adds bit
    ''' 3 (64 + 8 = 72), so gcRELEASE is the plain base value.
    ''' </summary>
    Public Const gcRELEASE As Short = 64
    Public Const gcMOMENTARY As Short = 72
#End Region
#Region "Max Sum Setting"

    Public Const gcMAXSUM As Short = 64

#End Region
#Region "Alpha String Sizes, Header Sizes, String Sizes"

    Public Const gcALPHASIZE As Short = 8
    Public Const gcLOCATIONALPHASIZE As Short = 16
    Public Const gcCONSOLEALPHASIZE As Short = 16
    Public Const gcDISPLAYLISTALPHASIZE As Short = 16
    Public Const gcPANELALPHASIZE As Short = 32
    Public Const gcDEVICEALPHASIZE As Short = 128
    Public Const gcVERSTRNGMAXSIZE As Short = 32
    Public Const gcNOTESIZE As Integer = 128

#End Region
#Region "Control Panel Size Constants"

    'Minimum amount of each of these objects in the warm boot file
    Public Const gcMAXSLOT As Short = 5
    Public Const gcMAXPORTS As Short = 15
    Public Const gcMAXADDRESS As Short = 3
    Public Const gcMAXDEVICE As Short = 15

    'Max Local channels per device (API setup)
    'Used for creating DSP Effects
    'RB
    '3 Console Links
    Public Const gcMAXLOCALINPUTS As Short = 444 'Audio Input and Dante Oscillator and AES
    ''' <summary>
    ''' 468 equals the end of the _RB output blocks below: gcDSPFXOUTPUTSTART_RB 404 plus 64 DSPFX
    ''' outputs. Likewise, gcMAXLOCALINPUTS 444 equals gcOFFSOURCE_RB.
    ''' </summary>
    Public Const gcMAXLOCALOUTPUTS As Short = 468 'Audio Output and AES and Dante Primary Secondary
    ''' <summary>
    ''' 16 * 130 = 2080, which fits in a Short. A product above 32767 would fail to compile as a
    ''' Short constant.
    ''' </summary>
    Public Const gcMAXLOCALRELAYS As Short = 16 * 130 'GPIO Relay and MCU Relay
    Public Const gcMAXLOCALOPTOS As Short = 16 * 130 'GPIO Optos and MCU Optos

    Public Const gcMAXLOCALEVENTS As Short = 1024 'Local Event storage maximum

    Public Const gcMAXSHOWS As Short = 16 'Store Show events
    Public Const gcMAXMUTES As Short = 7 'Most Panels have 7 mute buttons

    'Total Control Panel Maximums (ALL Devices)
    'RB
    '3 Console Links
    Public Const gcMAXINPUTS As Short = 14208
    Public Const gcMAXOUTPUTS As Short = 12982
    ''' <summary>
    ''' Each all-device total is gcMAXSYSTEMS (32) times a per-device maximum. Relays and optos are
    ''' 32 × 2080 = 66560, and gcMAXINPUTS above is 32 × 444 = 14208. These two must be Integer
    ''' because 66560 exceeds the Short range.
    ''' </summary>
    Public Const gcMAXRELAYS As Integer = 66560
    Public Const gcMAXOPTOS As Integer = 66560
    ''' <summary>
    ''' 256 * 128 = 32768, which equals gcMAXSYSTEMS × gcMAXLOCALEVENTS (32 × 1024). It is one past
    ''' the Short maximum, hence Integer.
    ''' </summary>
    Public Const gcMAXEVENTS As Integer = 256 * 128
    'Normal Upper maximum for 32K-D
    Public Const gcMAX32KDINPUTS As Short = 4096 * 2
    Public Const gcMAX32KDOUTPUTS As Short = 4096 * 2
    Public Const gcMAX32KDOPTOS As Short = 4096 * 2
    Public Const gcMAX32KDRELAYS As Short = 4096 * 2

    'Warm Boot File Modeling Constants
    Public Const gcSLOTCOUNT As Short = 6 'Reference for Control Panel File Scripting starting size
    'RB
    'Max Input Constants
    Public Const gcMAXSYSTEMS As Short = 32
    ''' <summary>
    ''' These _RB counts feed the _RB start offsets and gcOFFSOURCE_RB further down. Raising one
    ''' moves the start of every later block.
    ''' </summary>
    Public Const gcMAXUSERINPUTS_RB As Integer = 224
    Public Const gcMAXMIXBUSSES_RB As Integer = 92
    Public Const gcMAXNETWORKINPUTS_RB As Integer = 64
    Public Const gcMAXDSPFXINPUTS_RB As Integer = 64

    'Max Output Constants
    Public Const gcMAXUSEROUTPUTS_RB As Integer = 224
    Public Const gcMAXFIXEDOUTPUTS_RB As Integer = 24
    Public Const gcMAXNETWORKOUTPUTS_RB As Integer = 64
    Public Const gcMAXDSPFXOUTPUTS_RB As Integer = 64
    'Nucleus
    'Max Input Constants
    Public Const gcMAXUSERINPUTS_NUCL As Integer = 16
    ''' <summary>
    ''' These _NUCL counts feed the _NUCL start offsets and gcOFFSOURCE_NUCL further down in the
    ''' same way.
    ''' </summary>
    Public Const gcMAXMIXBUSSES_NUCL As Integer = 46
    Public Const gcMAXNETWORKINPUTS_NUCL As Integer = 64
    Public Const gcMAXDSPFXINPUTS_NUCL As Integer = 64

    'Max Output
    Public Const gcMAXUSEROUTPUTS_NUCL As Integer = 0
    ''' <summary>
    ''' A count of 0 makes gcMIXBUSOUTPUTSTART_NUCL equal gcUSEROUTPUTSTART_NUCL, both 0, so the
    ''' Nucleus output layout begins directly with mix busses.
    ''' </summary>
    Public Const gcMAXFIXEDOUTPUTS_NUCL As Integer = 32
    Public Const gcMAXNETWORKOUTPUTS_NUCL As Integer = 64
    Public Const gcMAXDSPFXOUTPUTS_NUCL As Integer = 64

    'Automation Constants
    Public Const gcMAXAUTOEVENTS As Short = 1000
    Public Const gcMAXSNAPSHOTS As Short = 200

    'Control Panel Table Size Constants
    Public Const gcMAXLOCATIONS As Integer = 32
    Public Const gcMAXCONSOLES As Integer = 16
    Public Const gcMAXMETERS As Integer = 6
    Public Const gcMAXCONSOLEBUTTONS As Integer = 31
    ''' <summary>
    ''' 16 * 4 = 64.
    ''' </summary>
    Public Const gcMAXDEVICEID As Integer = 16 * 4
    Public Const gcMAXAUX As Integer = 8
    ''' <summary>
    ''' 512 items matches 64 lists of 8 each.
    ''' </summary>
    Public Const gcMAXDISPLAYLISTITEMS As Integer = 512 '512 channels max
    Public Const gcMAXDISPLAYLISTS As Integer = 64 'or 64 Lists of 8
    Public Const gcMAXBUTTONS As Integer = 64
    Public Const gcMAXTEMPLATES As Integer = 64
    Public Const gcMAXGROUPITEMS As Integer = 16

    'The local (enhanced) device's system number
    Public Const gciENHANCEDDEVICEADDRESS As Short = 0

#End Region
#Region "Control Panel Type Definitions"
    '===================================================================================

    'For Control Panel Definition
    Public Const gcTYPE As Short = 100
    Public Const gcUDPSERVER As Short = 115
    Public Const gcRCS As Short = 120
    Public Const gcAUTOMATION As Short = 125
    Public Const gcSOFTPANEL As Short = 130
    Public Const gcANC8 As Short = 132
    Public Const gcAXC8 As Short = 131
    Public Const gcMINI As Short = 134
    Public Const gcMULTI As Short = 133
    Public Const gcINTERCOM As Short = 135
    Public Const gcIM As Short = 136
    Public Const gcTURRET As Short = 137
    Public Const gcFADER As Short = 138
    Public Const gcMULTIEX As Short = 140
    Public Const gcADMINPANEL As Short = 145
    Public Const gcUSICONSOLE As Short = 150
    'Button types
    Public Const gcbsMUTE As Short = 0
    'Matrix Channel Type
    Public Const gcOUTPUTSTATUS As Short = 160
    Public Const gcMEMRECALL As Short = 170

    'For All calls only
    Public Const gcALLCALL As Short = 127

#End Region
#Region "Matrix Channel Types"

    'Input Types
    'RB & NUCLEUS
    Public Const gcUSERINPUTTYPE As Short = 0
    ''' <summary>
    ''' Input type codes are 0 to 3, output types 4 to 7, and GPIO types 8 to 10. The DSPFX output
    ''' type is 11 rather than falling inside the output range, so a type cannot be classed as an
    ''' output just by testing 4 to 7.
    ''' </summary>
    Public Const gcMIXBUSINPUTTYPE As Short = 1
    Public Const gcNETWORKINPUTTYPE As Short = 2
    Public Const gcDSPFXINPUTTYPE As Short = 3
    'OutputTypes
    'RB & NUCLEUS
    Public Const gcUSEROUTPUTTYPE As Short = 4
    Public Const gcMIXBUSOUTPUTTYPE As Short = 5
    Public Const gcNETWORKOUTPUTTYPE As Short = 6
    Public Const gcFIXEDOUTPUTTYPE As Short = 7
    'GPIO Types
    Public Const gcOPTOTYPE As Short = 8
    Public Const gcRELAYTYPE As Short = 9
    Public Const gcTRIGGERTYPE As Short = 10
    Public Const gcDSPFXOUTPUTTYPE As Short = 11
    ''' <summary>
    ''' 14 lies in the gap left between the Chan class codes 12, 13 and 16 to 18, so it does not
    ''' clash with them.
    ''' </summary>
    Public Const gcSILENCETYPE As Short = 14 'Silence Detect Type for Mixmix and ATL10 Silence detect

    Public Const gcLOCATIONTYPE As Short = 20
    Public Const gcCONSOLETYPE As Short = 25

    Public Const gcDEVICEIDTYPE As Short = 30 'Device ID Information
    ''' <summary>
    ''' Same value as gcINVALIDCHANNELTYPE and GARRETRA_TYPE_UNKNOWN.
    ''' </summary>
    Public Const gcUNKNOWNTYPE As Short = 255
#End Region
#Region "Matrix Channel Offset Positions"
    'Non GPIO Channel positions
    'RB
    Public Const gcUSERINPUTSTART_RB As Short = 0
    ''' <summary>
    ''' Each input block starts where the previous one ends. User inputs start at 0, mix busses at 0
    ''' + 224 = 224, network inputs at 224 + 92 = 316, and DSPFX inputs at 316 + 64 = 380. The
    ''' Integer sums narrow to Short, which compiles only while each result stays at or below 32767.
    ''' </summary>
    Public Const gcMIXBUSINPUTSTART_RB As Short = gcUSERINPUTSTART_RB + gcMAXUSERINPUTS_RB
    Public Const gcNETWORKINPUTSTART_RB As Short = gcMIXBUSINPUTSTART_RB + gcMAXMIXBUSSES_RB
    Public Const gcDSPFXINPUTSTART_RB As Short = gcNETWORKINPUTSTART_RB + gcMAXNETWORKINPUTS_RB
    'Outputs
    Public Const gcUSEROUTPUTSTART_RB As Short = 0
    ''' <summary>
    ''' The output layout reuses gcMAXMIXBUSSES_RB as the mix-bus output count. User outputs start
    ''' at 0, mix busses at 224, network outputs at 224 + 92 = 316, fixed outputs at 316 + 64 = 380,
    ''' and DSPFX outputs at 380 + 24 = 404.
    ''' </summary>
    Public Const gcMIXBUSOUTPUTSTART_RB As Short = gcUSEROUTPUTSTART_RB + gcMAXUSEROUTPUTS_RB
    Public Const gcNETWORKOUTPUTSTART_RB As Short = gcMIXBUSOUTPUTSTART_RB + gcMAXMIXBUSSES_RB
    Public Const gcFIXEDOUTPUTSTART_RB As Short = gcNETWORKOUTPUTSTART_RB + gcMAXNETWORKOUTPUTS_RB
    Public Const gcDSPFXOUTPUTSTART_RB As Short = gcFIXEDOUTPUTSTART_RB + gcMAXFIXEDOUTPUTS_RB
    ''' <summary>
    ''' 224 + 92 + 64 + 64 = 444, one past the last _RB input index (DSPFX inputs occupy 380 to
    ''' 443). No real input can carry this value.
    ''' </summary>
    Public Const gcOFFSOURCE_RB As Integer = (gcMAXUSERINPUTS_RB + gcMAXMIXBUSSES_RB + gcMAXNETWORKINPUTS_RB + gcMAXDSPFXINPUTS_RB)

    'Nucleus
    Public Const gcUSERINPUTSTART_NUCL As Short = 0
    ''' <summary>
    ''' Nucleus inputs: user inputs at 0, mix busses at 0 + 16 = 16, network inputs at 16 + 46 = 62,
    ''' DSPFX inputs at 62 + 64 = 126.
    ''' </summary>
    Public Const gcMIXBUSINPUTSTART_NUCL As Short = gcUSERINPUTSTART_NUCL + gcMAXUSERINPUTS_NUCL
    Public Const gcNETWORKINPUTSTART_NUCL As Short = gcMIXBUSINPUTSTART_NUCL + gcMAXMIXBUSSES_NUCL
    Public Const gcDSPFXINPUTSTART_NUCL As Short = gcNETWORKINPUTSTART_NUCL + gcMAXNETWORKINPUTS_NUCL
    'Outputs
    Public Const gcUSEROUTPUTSTART_NUCL As Short = 0
    ''' <summary>
    ''' Nucleus outputs: user and mix-bus outputs both start at 0, network outputs at 0 + 46 = 46,
    ''' fixed outputs at 46 + 64 = 110, and DSPFX outputs at 110 + 32 = 142.
    ''' </summary>
    Public Const gcMIXBUSOUTPUTSTART_NUCL As Short = gcUSEROUTPUTSTART_NUCL + gcMAXUSEROUTPUTS_NUCL
    Public Const gcNETWORKOUTPUTSTART_NUCL As Short = gcMIXBUSOUTPUTSTART_NUCL + gcMAXMIXBUSSES_NUCL
    Public Const gcFIXEDOUTPUTSTART_NUCL As Short = gcNETWORKOUTPUTSTART_NUCL + gcMAXNETWORKOUTPUTS_NUCL
    Public Const gcDSPFXOUTPUTSTART_NUCL As Short = gcFIXEDOUTPUTSTART_NUCL + gcMAXFIXEDOUTPUTS_NUCL
    ''' <summary>
    ''' 16 + 46 + 64 + 64 = 190, one past the last Nucleus input index (DSPFX inputs occupy 126 to
    ''' 189).
    ''' </summary>
    Public Const gcOFFSOURCE_NUCL As Integer = (gcMAXUSERINPUTS_NUCL + gcMAXMIXBUSSES_NUCL + gcMAXNETWORKINPUTS_NUCL + gcMAXDSPFXINPUTS_NUCL)

    ''' <summary>
    ''' Channel type codes as Channel.Type holds them, beside the gc...TYPE codes above.
    ''' </summary>
    Public NotInheritable Class Chan
        ''' <summary>
        ''' The values 12, 13 and 16 to 18 avoid every module-level channel type code (0 to 11, 14,
        ''' 20, 25, 30 and 255), so both sets can appear in the same Type field without ambiguity.
        ''' Because the class is nested in the module, callers reach these as Chan.DST_OPTO and
        ''' similar.
        ''' </summary>
        Public Const DST_OPTO As Short = 12
        Public Const DST_RELAY As Short = 13
        Public Const DVC_OPTO As Short = 16
        Public Const DVC_RELAY As Short = 17
        Public Const DVC_TRIGGER As Short = 18
    End Class

    '===================================================================================
    'Show Alpha Channels
    Public Const gcCHANNELMASK As Integer = &HFFFF0000
    ''' <summary>
    ''' VB reads these 32-bit hex literals as Integer bit patterns: gcCHANNELMASK is -65536. ANDing
    ''' with gcCHANNELMASK keeps the top 16 bits (&amp;H12345678 gives &amp;H12340000). ANDing with
    ''' gcSYSTEMMASK clears only bits 16 to 23 (&amp;H12345678 gives &amp;H12005678).
    ''' </summary>
    Public Const gcSYSTEMMASK As Integer = &HFF00FFFF
    ''' <summary>
    ''' &amp;HFFFFFF is positive (16777215). ANDing with it clears the top byte and keeps the low 24
    ''' bits: &amp;H12345678 gives &amp;H345678.
    ''' </summary>
    Public Const gcTYPEMASK As Integer = &HFFFFFF

    ''' <summary>
    ''' The channel kind codes step by 10. The automation and crosspoint-request groups below reuse
    ''' the same numbers, so a value only identifies a kind within its own message field.
    ''' </summary>
    Public Const gcINPUT As Short = 10
    Public Const gcOUTPUT As Short = 20
    Public Const gcOPTO As Short = 30
    Public Const gcRELAY As Short = 40
    Public Const gcTRIGGER As Short = 50
    Public Const gcSHOW As Short = 190
    Public Const gcLOCATION As Short = 70
    Public Const gcCONSOLE As Short = 80
    ''' <summary>
    ''' 81 is gcCONSOLE plus one, and it equals gcALLCONSOLEALPHARQST.
    ''' </summary>
    Public Const gcAllCONSOLE As Short = 81

    '===================================================================================
    'For Automation
    Public Const gcLOCALINPUT As Short = 11
    ''' <summary>
    ''' Each local variant is its base kind plus 1 (gcINPUT 10 to 11, gcOUTPUT 20 to 21). The "all"
    ''' variants are base plus 5 (10 to 15, 20 to 25, 30 to 35, 40 to 45, 50 to 55).
    ''' </summary>
    Public Const gcLOCALOUTPUT As Short = 21
    Public Const gcALLINPUT As Short = 15
    Public Const gcALLOUTPUT As Short = 25
    Public Const gcALLOPTO As Short = 35
    Public Const gcALLRELAY As Short = 45
    Public Const gcALLTRIGGER As Short = 55

    '===================================================================================
    'For Crosspoint Map
    Public Const gcINPUTLINKS As Short = 0
    ''' <summary>
    ''' &amp;HA is 10 and &amp;HF is 15. The "all" map codes are their single-map codes plus 5, the
    ''' same step the automation "all" codes use.
    ''' </summary>
    Public Const gcOUTPUTLINKS As Short = &HA
    Public Const gcALLINPUTLINKS As Short = 5
    Public Const gcALLOUTPUTLINKS As Short = &HF

    '===================================================================================
    'For Cross Point Requests
    Public Const gcINPUTCHAN As Short = 0
    Public Const gcOUTPUTCHAN As Short = 1

    '===================================================================================
    'For Display List Requests
    Public Const gcINPUTDISPLAYLISTS As Short = &H0
    ''' <summary>
    ''' Input and output display-list codes reuse the crosspoint link values 0 and 10.
    ''' </summary>
    Public Const gcOUTPUTDISPLAYLISTS As Short = &HA

    '===================================================================================

    'For Network Configuration requests and sends
    Public Const gcNETWORKCONFIGURATIONTYPE As Integer = &H0
    Public Const gcNETWORKCONNECTIONTYPE As Integer = &H1

#End Region
#Region "Command Types"

    '*************************************************************************************
    'GPIO
    '*************************************************************************************
    Public Const gcGPIOTALLY As Short = 1
    ''' <summary>
    ''' Configuration codes are their matching state codes plus 5: opto 10 to 15, relay 11 to 16,
    ''' trigger 12 to 17.
    ''' </summary>
    Public Const gcOPTOSTATE As Short = 10
    Public Const gcRELAYSTATE As Short = 11
    Public Const gcTRIGGERSTATE As Short = 12
    Public Const gcOPTOCONFIG As Short = 15
    Public Const gcRELAYCONFIG As Short = 16
    Public Const gcTRIGGERCONFIG As Short = 17

    '*************************************************************************************
    'GAIN
    '*************************************************************************************
    Public Const gcINPUTTRIMGAIN As Short = 1
    Public Const gcOUTPUTTRIMGAIN As Short = 2
    Public Const gcXPOINTGAINGAIN As Short = 10
    Public Const gcMIXEROUTPUTGAIN As Short = 15
    Public Const gcFADERGAIN As Short = 20
    Public Const gcCONSOLEONOFFGAIN As Short = 24

    '*************************************************************************************
    'Inhibitted ports
    '*************************************************************************************
    Public Const gcINHIBITSALLRECEIVE As Short = 0
    Public Const gcINHIBITSALLSEND As Short = 1
    Public Const gcINHIBITTALLY As Short = 2
    Public Const gcINHIBITCOMMAND As Short = 3

    '*************************************************************************************
    'ADVANCED GAIN
    '*************************************************************************************
    Public Const gcADMINCOMMAND As Short = 0
    Public Const gcGAINTALLY As Short = 1
    Public Const gcGAININIT As Short = 2
    ''' <summary>
    ''' &amp;H40 is bit 6 (64). gcGAINUSEDEVICEID (1), gcGAINAUXCHANINCLUDED (2) and
    ''' gcGAINMAKESTEREOCHANGE (8) are separate single bits, so they combine by OR. For example, 1
    ''' Or 2 Or 8 = 11, and 11 And 8 tests the stereo flag.
    ''' </summary>
    Public Const gcGAINTALLYREQUESTED As Short = &H40
    Public Const gcGAINUSEDEVICEID As Short = 1
    Public Const gcGAINAUXCHANINCLUDED As Short = 2
    Public Const gcGAINMAKESTEREOCHANGE As Short = 8

    '*************************************************************************************
    'End of Message Bytes.
    '*************************************************************************************
    Public Const gcPHASECHANGE As Integer = 4

    Public Const gcSOURCECHANGE As Integer = 5
    Public Const gcSOURCEMODE As Integer = 6
    ''' <summary>
    ''' All message-type codes from here down fit in one byte (0 to 255), with 255 at the top as the
    ''' end-of-message value. This list shares most values with the legacy command types.
    ''' </summary>
    Public Const gcEOM As Integer = 255
    Public Const gcXPOINTCHANGE As Integer = 254
    Public Const gcGPIOSTATE As Integer = 253
    Public Const gcALPHATABLE As Integer = 252
    Public Const gcBUTTONS As Integer = 251
    Public Const gcLINKS As Integer = 248
    Public Const gcPOLL As Integer = 245
    Public Const gcACK As Integer = 244
    Public Const gcMETERING As Integer = 243
    Public Const gcINHIBITMAP As Integer = 241
    Public Const gcDISPLAYLIST As Integer = 240
    Public Const gcCONSOLECONTROL As Integer = 239
    Public Const gcICOMCHANNEL As Integer = 238
    Public Const gcMIXMINUSCTRL As Integer = 233
    Public Const gcSYSINFOREQUEST As Integer = 231
    Public Const gcLOCATIONMUTE As Integer = 228
    Public Const gcGAIN As Integer = 227
    Public Const gcCONFIG As Integer = 226
    Public Const gcPANELSTATUS As Integer = 225
    Public Const gcSLOTCONFIG As Integer = 224
    Public Const gcDESCRIPTION As Integer = 223
    Public Const gcNETWORKCONFIG As Integer = 222
    Public Const gcCDATA As Integer = 220
    Public Const gcCONSOLECONFIG As Integer = 218
    Public Const gcAUTOEVENTS As Integer = 216
    Public Const gcCONSOLESNAPSHOTS As Integer = 215
    Public Const gcCHANLABELOVERRIDE As Integer = 213
    Public Const gcCHANNELINFO As Integer = 211
    Public Const gcXPTMOD As Integer = 210
    Public Const gcSUPERTAKETALLY As Integer = 209
    Public Const gcDEVICEIDINFO As Integer = 208
    Public Const gcSILENCEDETECT As Integer = 206
    Public Const gcUSERGROUPDATA As Integer = 204

    Public Const gcMCUSYNC As Integer = 198
    Public Const gcFXDSPCONFIG As Integer = 197

    Public Const gcERROR As Integer = 176
    Public Const gcMODULEUPGRADE As Integer = 165
    Public Const gcNOTICE As Integer = 164
    Public Const gcFILEDATA As Integer = 163
    Public Const gcAUDIOLEVEL As Integer = 160
    Public Const gcNOSWITCHER As Integer = 131
    Public Const gcDEMOMSG As Integer = 130
    Public Const gcLOGINTYPE As Integer = 129
    Public Const gcPASSWORD As Integer = 128

#End Region
#Region "Query and Request Types"

    '*********************************************************************************************
    'INFORMATION REQUESTS
    '*********************************************************************************************
    Public Const gcINFOREQUESTCOUNT As Short = 46
    Public Const gcINFOREQUESTDELAY As Short = 1200

    '*********************************************************************************************
    'SYSTEM ALPHA AND NUMERIC REQUESTS 'XPOINT CONFIGURATION REQUEST
    '*********************************************************************************************

    'System Alphas
    Public Const gcINPUTALPHARQST As Short = 10
    ''' <summary>
    ''' Each system alpha request equals its channel kind code: input 10, output 20, opto 30, relay
    ''' 40, trigger 50, location 70, console 80. The show request (90) does not match gcSHOW (190).
    ''' </summary>
    Public Const gcOUTPUTALPHARQST As Short = 20
    Public Const gcOPTOALPHARQST As Short = 30
    Public Const gcRELAYALPHARQST As Short = 40
    Public Const gcTRIGGERALPHARQST As Short = 50
    Public Const gcSHOWRQST As Short = 90
    Public Const gcLOCATIONALPHARQST As Short = 70
    Public Const gcCONSOLEALPHARQST As Short = 80
    'Automation Alphas
    Public Const gcLOCALINPUTALPHARQST As Short = 11
    ''' <summary>
    ''' These match gcLOCALINPUT through gcAllCONSOLE value for value (11, 21, 15, 25, 35, 45, 55,
    ''' 81).
    ''' </summary>
    Public Const gcLOCALOUTPUTALPHARQST As Short = 21
    Public Const gcALLINPUTALPHARQST As Short = 15
    Public Const gcALLOUTPUTALPHARQST As Short = 25
    Public Const gcALLOPTOALPHARQST As Short = 35
    Public Const gcALLRELAYALPHARQST As Short = 45
    Public Const gcALLTRIGGERALPHARQST As Short = 55
    Public Const gcALLCONSOLEALPHARQST As Short = 81

    'Crosspoint map requests
    Public Const gcINPUTLINKSRQST As Short = &H64
    ''' <summary>
    ''' Each crosspoint map request is 100 plus the matching map code. &amp;H64 is 100 +
    ''' gcINPUTLINKS 0, &amp;H6E is 100 + 10, &amp;H69 is 100 + 5, and &amp;H73 is 100 + 15.
    ''' </summary>
    Public Const gcOUTPUTLINKSRQST As Short = &H6E
    Public Const gcALLINPUTLINKSRQST As Short = &H69
    Public Const gcALLOUTPUTLINKSRQST As Short = &H73

    'Crosspoint requests
    Public Const gcINCHANRQST As Short = 130
    ''' <summary>
    ''' 135 is gcINCHANRQST plus 5.
    ''' </summary>
    Public Const gcOUTCHANRQST As Short = 135

    'Console Config
    Public Const gcCONSOLECONFIGRQST As Short = 230

    'Description String
    Public Const gcDESCRIPTIONRQST As Short = 140

    'Panel Status
    Public Const gcPANELSTATUSRQST As Short = 150
    Public Const gcPANELCONFIGRQST As Short = 190
    Public Const gcSLOTCONFIGRQST As Short = 225
    Public Const gcMIXMINUSINFORQST As Short = 235


    'GPIO Requests
    Public Const gcOPTOCONFIGRQST As Short = 240
    Public Const gcRELAYCONFIGRQST As Short = 241
    Public Const gcTRIGGERCONFIGRQST As Short = 242
    Public Const gcOPTOSTATERQST As Short = 245
    Public Const gcRELAYSTATERQST As Short = 246
    Public Const gcTRIGGERSTATERQST As Short = 247

    'Automation Event Request
    Public Const gcAUTOEVENTRQST As Short = 250

    'Gain Requests
    Public Const gcINPUTTRIMGAINRQST As Short = 300
    Public Const gcOUTPUTTRIMGAINRQST As Short = 310
    Public Const gcMIXEROUTPUTGAINRQST As Short = 311
    Public Const gcMETERDATARQST As Short = 400

    'CrossPoint requests and Downloads
    Public Const gcCROSSPOINTMAPRQST As Short = &H1


    Public Const gcINHIBITMAPRQST As Short = &H8
    Public Const gcBUTTONSRQST As Short = 210
    Public Const gcINDISPLAYLISTRQST As Short = 120
    Public Const gcOUTDISPLAYLISTRQST As Short = 125
    Public Const gcLOCATIONMUTERQST As Short = 350
    Public Const gcDEVICEIDRQST As Short = &H9B
    Public Const gcNETWORKCONFIGRQST As Short = 141
    Public Const gcNETWORKCONNECTIONRQST As Short = 142

#End Region
#Region "Smart Panel Versions"

    'Smart Panel Configuration Constants
    Public Const gcSPBUTTONS As Short = &H52
    ''' <summary>
    ''' The list request codes are their channel kind codes plus 1 (input 11, output 21, opto 31,
    ''' relay 41). &amp;H52 is 82.
    ''' </summary>
    Public Const gcSPINLISTS As Short = 11
    Public Const gcSPOUTLISTS As Short = 21
    Public Const gcSPOPTOLISTS As Short = 31
    Public Const gcSPRELAYLISTS As Short = 41
    Public Const gcSPTEMPLATES As Short = &H52
    Public Const gcUSERGROUPS As Short = 83

#End Region
#Region "Event Triggers"

    'Event Trigger Types
    Public Const gcEVENT_TRIGTYPE_TIME As Integer = 0
    Public Const gcEVENT_TRIGTYPE_OPTO As Integer = 1
    Public Const gcEVENT_TRIGTYPE_RELAY As Integer = 2
    Public Const gcEVENT_TRIGTYPE_TRIGGER As Integer = 3
    Public Const gcEVENT_TRIGTYPE_XPOINTCON As Integer = 4
    Public Const gcEVENT_TRIGTYPE_XPOINTCH As Integer = 5
    Public Const gcEVENT_TRIGTYPE_SRCSELECT As Integer = 6
    Public Const gcEVENT_TRIGTYPE_SHOWSAVE As Integer = 7
    Public Const gcEVENT_TRIGTYPE_SHOWRESTORE As Integer = 8
    ''' <summary>
    ''' Trigger types run 0 to 8, so 9 is their count. It works as an exclusive loop bound or an
    ''' array length, and it must be raised when a type is added after 8.
    ''' </summary>
    Public Const gcEVENT_TRIGTYPE_MAXVALUE As Integer = 9 'Set to Number of Trigger Types

    'Event storage constants
    Public Const gcEVENT_MAX_TOTAL As Integer = 1000 'Server Side only
    ''' <summary>
    ''' Nine trigger types at 256 each would allow 2304 events, above the 1000 in gcEVENT_MAX_TOTAL.
    ''' The per-type limit alone therefore does not keep the total in range.
    ''' </summary>
    Public Const gcEVENT_MAX_EACHTYPE As Integer = 256 'Server Side only for each type normal 255
    Public Const gcEVENT_MAX_ACTIONS As Integer = 8
    'Number of Selectable Conditional actions
    Public Const gcEVENT_MAX_CONDITIONS As Integer = 8

    'Event Cross Point Submenu options
    Public Const gcEVENT_TRIGTYPE_XPOINTANY As Integer = 2
    ''' <summary>
    ''' These submenu codes are 0 to 2, separate from the trigger type codes above despite the
    ''' shared prefix.
    ''' </summary>
    Public Const gcEVENT_TRIGTYPE_XPOINTFIRST As Integer = 1
    Public Const gcEVENT_TRIGTYPE_XPOINTNONE As Integer = 0

#End Region
#Region "Protocol Constants"
    'Protocol definitions (Matches Client and Legacy Definitions)
    Public Const gcSEND As Short = 0
    ''' <summary>
    ''' The legacy module uses 2 for its receive direction, so these direction codes are not
    ''' interchangeable with gcLEGACYRECEIVE.
    ''' </summary>
    Public Const gcRECEIVE As Short = 3

    'Yes/No definitions (TRUE / FALSE)
    Public Const gcYES As Short = 1
    Public Const gcNO As Short = 0

    Public Const gcTRUE As Short = 1
    Public Const gcFALSE As Short = 0

    'Unity Gain Value
    Public Const gcUNITYGAIN As Short = 1024
    'Gain Offset
    Public Const gcGAINOFF As Short = 24
    'Maximum or minimum gain value
    Public Const gcMAXGAIN As Short = 2048

    'Origin Information
    Public Const gcORIGIN_CTLPNL As Integer = &H0
    ''' <summary>
    ''' Origin codes fit in 7 bits. gcORIGIN_UNKNOWN (&amp;H7F, 127) is the highest 7-bit value,
    ''' above every named origin, whose largest is &amp;H11 (17).
    ''' </summary>
    Public Const gcORIGIN_USI As Integer = &H5
    Public Const gcORIGIN_NETUSI As Integer = &H6
    Public Const gcORIGIN_WEBPAGE As Integer = &HA
    Public Const gcORIGIN_TELNET As Integer = &HB
    Public Const gcORIGIN_ADMIN As Integer = &HC
    Public Const gcORIGIN_AUTO As Integer = &HD
    Public Const gcORIGIN_SALVO As Integer = &HF
    Public Const gcORIGIN_MIXM As Integer = &H10
    Public Const gcORIGIN_MIRROR As Integer = &H11
    Public Const gcORIGIN_UNKNOWN As Integer = &H7F

    'SERVER Sockets:
    Public Const gcSOCKET_TYPE_ADMIN As Integer = 0
    Public Const gcSOCKET_TYPE_CMND_PRI_HI As Integer = 1
    Public Const gcSOCKET_TYPE_CMND_PRI_MED As Integer = 2
    Public Const gcSOCKET_TYPE_CMND_PRI_LOW As Integer = 3
    Public Const gcSOCKET_TYPE_USI As Integer = 5
    Public Const gcSOCKET_TYPE_TELNET As Integer = 10
    Public Const gcSOCKET_TYPE_AUTODISCVR As Integer = 15

    ''' <summary>
    ''' Equal to gcSOCKET_TYPE_AUTODISCVR, the largest socket type. The socket type values are not
    ''' contiguous (0 to 3, 5, 10, 15), so this is an upper bound, not a count.
    ''' </summary>
    Public Const gcSOCKET_TYPE_MAXVALUE As Integer = 15 'Highest value for the above

#End Region
#Region "Effects Constants"

    '============================================================================= 
    'Limitation constants
    '=============================================================================
    Public Const gcMAXFXPARAMS As Integer = 16
    'Maximum Parameters for any Effect
    Public Const gcMAXEFFECTS As Integer = 96
    ''' <summary>
    ''' 192 is twice gcMAXEFFECTS. At gcMAXPLUGINSPERCHAIN (4), it fills 48 full chains.
    ''' </summary>
    Public Const gcMAXPLUGINS As Integer = 192
    Public Const gcMAXPLUGINSPERCHAIN As Integer = 4
    '=============================================================================
    'Effect numbers
    '=============================================================================
    Public Const gcFXTONE As Integer = 100
    ''' <summary>
    ''' Effect numbers step by 100 from 100 to 700, then jump to 1200 and 1300.
    ''' </summary>
    Public Const gcFXHILOEQ As Integer = 200
    Public Const gcFXCOMP1 As Integer = 300
    Public Const gcFXCMP1M As Integer = 400
    Public Const gcFXLEVEL As Integer = 500
    Public Const gcFXHIMIDLOEQ As Integer = 600
    Public Const gcFXHI2MLOEQ As Integer = 700
    Public Const gcFXAGC1M As Integer = 1200
    ''' <summary>
    ''' Each second AGC variant is its first plus 1 (1200 to 1201, 1300 to 1301).
    ''' </summary>
    Public Const gcFXAGC2M As Integer = 1201
    Public Const gcFXAGC1 As Integer = 1300
    Public Const gcFXAGC2 As Integer = 1301

#End Region
#Region "Constants - ASCII"

    Public Const gcCONTROLZ As Integer = 26 'Control-Z Character
    Public Const gcRETURN As Integer = 13 'Carriage Return Character
    ''' <summary>
    ''' Unlike gcCONTROLZ and gcRETURN, which are Integer character codes, this is a one-character
    ''' String. Compare it to text directly, and pass the other two through Chr before comparing
    ''' them to strings.
    ''' </summary>
    Public Const csESC As String = Chr(27) 'Escape Character

#End Region

End Module
