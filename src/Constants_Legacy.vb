''' <summary>
''' Legacy protocol numbers. Many names match Constants, but several values differ, so a byte
''' must be decoded with the table for the connection it arrived on.
''' </summary>
Module Constants_Legacy

    '****************************************************************************
    'From Client a - z & 0-9 Address
    '****************************************************************************
    'Copy of Constants - Reference as of 18 - Oct - 2002

    '****************************************************************************
    'Legacy Command Direction Constants
    '****************************************************************************
    Public Const gcLEGACYSEND As Short = 0
    ''' <summary>
    ''' 2 here, against 3 for gcRECEIVE.
    ''' </summary>
    Public Const gcLEGACYRECEIVE As Short = 2

    '****************************************************************************
    'Legacy Command Types
    '****************************************************************************

    Public Const gcLEGACYEOM As Integer = 255
    ''' <summary>
    ''' EOM 255, cross-point change 254, alpha table 252, poll 245 and ack 244 have the same
    ''' values as in the main table.
    ''' </summary>
    Public Const gcLEGACYXPOINTCHANGE As Integer = 254
    ''' <summary>
    ''' 253 is gcGPIOSTATE in the main table. gcBUTTONS there is 251, which is gcLEGACYTEMPLATES
    ''' here.
    ''' </summary>
    Public Const gcLEGACYBUTTONS As Integer = 253
    Public Const gcLEGACYALPHATABLE As Integer = 252
    Public Const gcLEGACYTEMPLATES As Integer = 251
    Public Const gcLEGACYLINKS As Integer = 250
    Public Const gcLEGACYOPTORELAYCONFIG As Integer = 249
    ''' <summary>
    ''' 248 is gcLINKS in the main table. The main gcINHIBITMAP is 241, which is
    ''' gcLEGACYNOSWITCHER here.
    ''' </summary>
    Public Const gcLEGACYINHIBITMAP As Integer = 248
    Public Const gcLEGACYRELAYOPTO As Integer = 247
    Public Const gcLEGACYXPOINTMAP As Integer = 246
    Public Const gcLEGACYPOLL As Integer = 245
    Public Const gcLEGACYACK As Integer = 244
    Public Const gcLEGACYNACK As Integer = 243
    Public Const gcLEGACYSYSINFOREQUEST As Integer = 242
    Public Const gcLEGACYNOSWITCHER As Integer = 241
    Public Const gcLEGACYSTATUS As Integer = 240
    Public Const gcLEGACYCLOCKCONFIG As Integer = 239
    Public Const gcLEGACYGAINOFFSET As Integer = 238
    Public Const gcLEGACYCLOCK As Integer = 237
    Public Const gcLEGACYSERIAL As Integer = 236
    Public Const gcLEGACYSALVOEVENTS As Integer = 235
    Public Const gcLEGACYSALVOEXECUTE As Integer = 234
    Public Const gcLEGACYOPTORELAYINITSTATE As Integer = 233
    Public Const gcLEGACYMCUOPTIONS As Integer = 231
    Public Const gcLEGACYLVDS As Integer = 230
    Public Const gcLEGACYVERSION As Integer = 229
    ''' <summary>
    ''' 228 is gcLOCATIONMUTE in the main table; location mute is 221 here.
    ''' </summary>
    Public Const gcLEGACYDESCRIPTION As Integer = 228
    Public Const gcLEGACYGAIN As Integer = 227
    Public Const gcLEGACYCONFIG As Integer = 226
    Public Const gcLEGACYSTATE As Integer = 225
    Public Const gcLEGACYADVANCEDGAIN As Integer = 224
    Public Const gcLEGACYDISPLAYLIST As Integer = 223
    Public Const gcLEGACYICOMCHANNEL As Integer = 222
    Public Const gcLEGACYLOCATIONMUTE As Integer = 221
    Public Const gcLEGACYCDATA As Integer = 220
    Public Const gcLEGACYOPTORELAYSETS As Integer = 219
    Public Const gcLEGACYCONSOLECONFIG As Integer = 218
    Public Const gcLEGACYDEVICEIDINFO As Integer = 217
    Public Const gcLEGACYAUTOEVENTS As Integer = 216
    Public Const gcLEGACYCONSOLESNAPSHOTS As Integer = 215
    Public Const gcLEGACYCHANNELONOFF As Integer = 214
    Public Const gcLEGACYCHANLABELOVERRIDE As Integer = 213
    Public Const gcLEGACYXPTMOD As Integer = 211
    Public Const gcLEGACYTRANSITIONCONTROL As Integer = 210
    Public Const gcLEGACYSUPERTAKETALLY As Integer = 209
    Public Const gcLEGACYMULTIMESSAGE As Integer = 208
    Public Const gcLEGACYMIXMINUSCTRL As Integer = 207
    Public Const gcLEGACYIPCONFIGURATION As Integer = 206
    Public Const gcLEGACYADVANCEDINFOREQUEST As Integer = 205
    Public Const gcLEGACYUSERGROUPDATA As Integer = 204
    Public Const gcLEGACYSILENCEDETECT As Integer = 203
    Public Const gcLEGACYKELCONFIG As Integer = 202
    Public Const gcLEGACYFXDSPCONFIG As Integer = 197
    ''' <summary>
    ''' 198 and 197 also match gcMCUSYNC and gcFXDSPCONFIG.
    ''' </summary>
    Public Const gcLEGACYMCUSYNC As Integer = 198
    Public Const gcLEGACYLEVELDATA As Integer = 195
    ''' <summary>
    ''' From here down the values equal their main-table counterparts (176, 165, 164, 163, 160,
    ''' 130, 129, 128).
    ''' </summary>
    Public Const gcLEGACYERROR As Integer = 176
    Public Const gcLEGACYMODULEUPGRADE As Integer = 165
    Public Const gcLEGACYNOTICE As Integer = 164
    Public Const gcLEGACYFILEDATA As Integer = 163
    Public Const gcLEGACYAUDIOLEVEL As Integer = 160
    Public Const gcLEGACYLOGINTYPE As Integer = 129
    Public Const gcLEGACYDEMOMSG As Integer = 130
    Public Const gcLEGACYPASSWORD As Integer = 128

#Region "Requests"
    '****************************************************************************
    'Legacy Request Types
    '****************************************************************************

    Public Const gcLEGACYSENDALL As Integer = &H0 'Send all buttons/talkbackconfigs in active bank
    ''' <summary>
    ''' Request codes are single bytes: &amp;H00 to &amp;H42, then decimal 90 to 210.
    ''' </summary>
    Public Const gcLEGACYPASSWORDRQST As Integer = &H1 'Request the gcPASSWORD 
    Public Const gcLEGACYVERSIONRQST As Integer = &H2 'Request the gcVERSION string from the mainframe
    Public Const gcLEGACYSTATUSRQST As Integer = &H3 'Request the panels current configuration status
    Public Const gcLEGACYSTATERQST As Integer = &H4 'Request the complete panel status (Bus/Source)
    Public Const gcLEGACYDESCRIPTIONRQST As Integer = &H5 'Request the recalled warm boot file description
    Public Const gcLEGACYCONFIGURATIONRQST As Integer = &H6 'Request the specific PANELCONFIG information
    Public Const gcLEGACYXPOINTREQUEST As Integer = &H7

    Public Const gcLEGACYINPUTALPHAS As Integer = &H8 'Request source Alpha data by channel
    Public Const gcLEGACYOUTPUTALPHAS As Integer = &H9 'Request bus Alphadata by channel

    ''' <summary>
    ''' &amp;HC00 is 3072, which does not fit in one byte, unlike the request codes around it.
    ''' </summary>
    Public Const gcLEGACYLINKRQST As Integer = &HC00 'Request the Crosspoint maps for updates
    Public Const gcLEGACYINPUTLINKS As Integer = &HA 'Request crosspoint map(s) for assigned inputs (20 at a time)
    Public Const gcLEGACYOUTPUTLINKS As Integer = &HB 'Request crosspoint map(s) for assigned outputs (20 at a time)
    Public Const gcLEGACYINHIBITSRQST As Integer = &HC 'Request inhibited source and bus information
    Public Const gcLEGACYBUTTONSRQST As Integer = &HD 'Request button configurations for defined buttons
    Public Const gcLEGACYSALVOSRQST As Integer = &HE 'GET SALVO EVENT DATA: Send events for each SALVO Number in order
    Public Const gcLEGACYGAINRQST As Integer = &HF 'Request the current source/bus attenuation amounts
    Public Const gcLEGACYRELAYSTATERQST As Integer = &H10 'Request the current state of all RELAY GPIOs
    Public Const gcLEGACYOPTOSTATERQST As Integer = &H11 'Request the current state of all OPTO GPIOs
    Public Const gcLEGACYCLOCKRQST As Integer = &H12 'Request the size and direcion of clock capability
    Public Const gcLEGACYLVDSRQST As Integer = &H13

    Public Const gcLEGACYINDISPLIST As Integer = &H14
    Public Const gcLEGACYOUTDISPLIST As Integer = &H15
    Public Const gcLEGACYGAINOFFSETRQST As Integer = &H16

    Public Const gcLEGACYOPTORELAYCONFIGRQST As Integer = &H17
    Public Const gcLEGACYOPTOALPHAS As Integer = &H18
    Public Const gcLEGACYRELAYALPHAS As Integer = &H19
    Public Const gcLEGACYTRANSITIONRQST As Integer = &H1A
    Public Const gcLEGACYLOCATIONALPHAS As Integer = &H1B
    Public Const gcLEGACYCONSOLEALPHAS As Integer = &H1C
    Public Const gcLEGACYSUPPLEMENTALCONFIG As Integer = &H1D
    Public Const gcLEGACYINCHANCONFIG As Integer = &H1E
    Public Const gcLEGACYOUTCHANCONFIG As Integer = &H1F
    Public Const gcLEGACYLOCATIONMUTERQST As Integer = &H20
    Public Const gcLEGACYCDATARQST As Integer = &H21
    Public Const gcLEGACYOPTORELAYSETSRQST As Integer = &H22
    Public Const gcLEGACYCONSOLECONFIGRQST As Integer = &H23
    Public Const gcLEGACYDEVICEIDINFORQST As Integer = &H24
    Public Const gcLEGACYAUTOEVENTSRQST As Integer = &H25
    Public Const gcLEGACYSNAPSHOTALPHAS As Integer = &H26
    Public Const gcLEGACYMIXMINUSINFO As Integer = &H27
    Public Const gcLEGACYGROUPITEMRQST As Integer = &H28
    Public Const gcLEGACYICOMCONFIGRQST As Integer = &H29
    Public Const gcLEGACYREMOTEXPOINTRQST As Integer = &H2A
    Public Const gcLEGACYSAMPLERATERQST As Integer = &H2B

    Public Const gcLEGACYTEMPLATEALPHAS As Integer = &H2D
    Public Const gcLEGACYGROUPALPHAS As Integer = &H2E

    Public Const gcLEGACYLOCALINPUTALPHAS As Integer = &H2F 'Local input pair remapping Alpha requests
    Public Const gcLEGACYLOCALOUTPUTALPHAS As Integer = &H30 'Local output pair remapping  Alpha requests

    Public Const gcLEGACYNETWORKSTATUSRQST As Integer = &H31 'Network internal switcher status request
    Public Const gcLEGACYIPADDRCONFIGSLOTRQST As Integer = &H32 'IP Address configuration request by slot
    Public Const gcLEGACYIPADDRCONFIGPORTRQST As Integer = &H33 'IP Address configuration request by port
    Public Const gcLEGACYIPPORTCONFIGSLOTRQST As Integer = &H34 'IP Port configuration request by port
    Public Const gcLEGACYIPPORTCONFIGPORTRQST As Integer = &H35 'IP Port configuration request by slot
    Public Const gcLEGACYMACADDRESSSLOTRQST As Integer = &H36 'MAC Address configuration request per slot
    Public Const gcLEGACYMACADDRESSPORTRQST As Integer = &H37 'MAC Address configuration request per port 
    Public Const gcLEGACYIPCONNECTIONSLOTRQST As Integer = &H38 'Current IP Connection information by slot
    Public Const gcLEGACYIPCONNECTIONPORTRQST As Integer = &H39 'Current IP Connection information by port

    Public Const gcLEGACYUSERGROUPDATARQST As Integer = &H3A '58 - Request user group data if available

    Public Const gcLEGACYSPBUTTONSRQST As Integer = &H3B                  'SP Buttons request data
    Public Const gcLEGACYSPINDISPLISTRQST As Integer = &H3C              'SP Channel display lists
    Public Const gcLEGACYSPOUTDISPLISTRQST As Short = &H3D                  'SP Matrix Out display lists
    Public Const gcLEGACYSPOPTODISPLISTRQST As Short = &H3E                  'SP OPTO display lists
    Public Const gcLEGACYSPRELAYDISPLISTRQST As Short = &H3F                  'SP RELAY display lists
    Public Const gcLEGACYTRIGGERALPHARQST As Short = &H41                   '65-Request Trigger Alphas
    Public Const gcLEGACYSLEVELRQST As Short = &H42                                     '66 - Request Audio Levels

    '-DSP FX configuration
    Public Const gcLEGACYSILENCEDETECTCONFIG As Short = 90
    Public Const gcLEGACYSILENCEDETECTSTATUS As Short = 91

    ''' <summary>
    ''' Decimal from here. The values 100 to 106 stay clear of the &amp;H00 to &amp;H42 codes
    ''' above.
    ''' </summary>
    Public Const gcLEGACYDSPFXBUNDLES As Short = 100                             'Send DSPFX Bundle Names (32 size byte fixed)
    Public Const gcLEGACYDSPFXALLOCATION As Short = 101                        'Send DSPFX Bundle Allocation status
    Public Const gcLEGACYDSPFXASSIGNMENT As Short = 102                        'Send current remapping of DSPFX used by slot and definition of linked channels
    Public Const gcLEGACYDSPPARAMINIT As Short = 103                           'After new BundleCreated this is a response to ensure that parameters are correct
    Public Const gcLEGACYDSPBUNDLECOMP As Short = 104                           'After new parameters set it will send the entire set of combinations used in DSPFX Bundles
    'This eliminates the need to have to calculate them and keeps the DSP Manager at the server level allowing for future expansion of module
    Public Const gcLEGACYDSPCONSOLEASSIGN As Short = 105
    Public Const gcLEGACYDSPEFFECTLOCATION As Short = 106

    Public Const gcLEGACYLOCALKELCONFIG As Short = 200
    Public Const gcLEGACYREMOTEOUTASSOC As Short = 202
    Public Const gcLEGACYREMOTEKELDATA As Short = 205
    Public Const gcLEGACYSYSTEMALPHAS As Short = 210

#End Region
#Region "Alpha Request Types"

    '****************************************************************************
    'Legacy Alpha Request Types 
    '****************************************************************************

    Public Const gcLEGACYINPUT As Short = 10
    ''' <summary>
    ''' Input 10, output 20, opto 30 and relay 40 equal gcINPUT to gcRELAY. Trigger 35, location
    ''' 60 and console 70 do not; 70 is gcLOCATION in the main table.
    ''' </summary>
    Public Const gcLEGACYOUTPUT As Short = 20

    ''' <summary>
    ''' Each local variant is its base plus 2 (12, 22), where the main table's gcLOCALINPUT and
    ''' gcLOCALOUTPUT are base plus 1.
    ''' </summary>
    Public Const gcLEGACYLOCALINPUT As Short = 12
    Public Const gcLEGACYLOCALOUTPUT As Short = 22
    ''' <summary>
    ''' 21 sits between output 20 and local output 22, and it equals gcLOCALOUTPUT in the main
    ''' table.
    ''' </summary>
    Public Const gcLEGACYMIXMINUSOUTPUT As Short = 21

    Public Const gcLEGACYSALVOS As Short = 50

    Public Const gcLEGACYOPTO As Short = 30
    Public Const gcLEGACYTRIGGER As Short = 35
    Public Const gcLEGACYRELAY As Short = 40

    Public Const gcLEGACYLOCATION As Short = 60
    Public Const gcLEGACYCONSOLE As Short = 70
    Public Const gcLEGACYTEMPLATE As Short = 80
    Public Const gcLEGACYGROUP As Short = 81

#End Region
#Region "Gain Group Settings"

    '======================================================================
    'Gain Groups
    '======================================================================
    Public Const gcLEGACYRIOGRAND As Short = 1351
    'Gain Type definitions
    Public Const gcLEGACYINITIALINGAIN As Short = &H0           'When source/input is used as a source in creation of bus/output
    ''' <summary>
    ''' With &amp;HA = 10 and &amp;HF = 15, the gain types are 0, 1, 2, 3, 10 and 15, not a
    ''' contiguous range.
    ''' </summary>
    Public Const gcLEGACYINPUTSENSITIVITY As Short = &H1         'Input gain on entering switcher (controls nothing)
    Public Const gcLEGACYDSPMIXGAIN As Short = &HF          'Set in DSP Effect FX Effect Parameter for each unique source used
    Public Const gcLEGACYDSPSOURCEMIXGAIN As Short = &HA           'Set in DSP Effect FX Effect Parameter for summation channel 
    Public Const gcLEGACYMASTEROUTPUTGAIN As Short = &H2         'Initial Values supplied by Mixmix Source Gain Not required sets relationship of Master to Source
    Public Const gcLEGACYFINALOUTPUTGAIN As Short = &H3         'Gain Values set after the non summation feedforward process

#End Region
#Region "Constants - Misc"

    ''' <summary>
    ''' Smaller than gcTRANSMITBUFFERSIZE (500000) in Constants.
    ''' </summary>
    Public Const gcLEGACYTRANSMITBUFFERSIZE As Integer = 300000 'Used for file and socket transmission.

#End Region

End Module
