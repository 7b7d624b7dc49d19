''' <summary>
''' Gives every language-dependent message a fixed integer identifier, from 1 (txtLoad) up to 628
''' (txt_UTCInfo2). Each constant is one above the one before it, so the values run without gaps or
''' repeats across all prefixes and blank-line groups. The module holds only these constants: no
''' text, no methods and no state. Several runs are laid out so an identifier can be computed from a
''' position instead of named, as in the ELSP_event block and the weekday and Rfconf function runs.
''' Renumbering a constant changes which entry every reference to it gets, and a new identifier
''' keeps the sequence intact by taking 629.
''' </summary>
Module LANGUAGEFILE
    'NACHRICHTEN, LANGUAGE DEPENDENT
    Public Const txtLoad As Integer = 1
    ''' <summary>
    ''' Numbering begins at 1 with txtLoad rather than at 0, so within this module 0 names no
    ''' message. From here on each constant is its predecessor plus one, e.g. txtOneButtonGo = 1 + 1
    ''' = 2.
    ''' </summary>
    Public Const txtOneButtonGo As Integer = 2 'one button go
    Public Const txtConnectPc As Integer = 3
    Public Const txtManagement As Integer = 4 'management
    Public Const txtExit As Integer = 5 'exit
    Public Const txtTimezones As Integer = 6
    ''' <summary>
    ''' Singular and plural wordings get separate identifiers (txtTimezones 6 and txtTimezone 7, and
    ''' likewise holidays, devices and transponders). Switching a reference between them picks a
    ''' different entry, not another form of the same one.
    ''' </summary>
    Public Const txtTimezone As Integer = 7
    Public Const txtVacations As Integer = 8 'vacations
    Public Const txtHolidays As Integer = 9 'holidays
    Public Const txtHoliday As Integer = 10 'holiday
    Public Const txtDevices As Integer = 11 'devices
    Public Const txtDevice As Integer = 12 'device
    Public Const txtTransponders As Integer = 13 'transponders
    Public Const txtTransponder As Integer = 14 'transponder
    Public Const txtEvents As Integer = 15 'events
    Public Const txtPassword As Integer = 16 'password
    Public Const txtSystem As Integer = 17 'system
    Public Const txtBack As Integer = 18 'back
    Public Const txtLanguage As Integer = 19 'language
    Public Const txtRestart As Integer = 20
    Public Const txtSetup As Integer = 21 'setup
    ''' <summary>
    ''' The small-caps variant is its own identifier, 22, one above txtSetup 21.
    ''' txtManagementSmallCaps is 598, far from txtManagement 4, so such variants are paired by name
    ''' and not by position.
    ''' </summary>
    Public Const txtSetupSmallCaps As Integer = 22
    Public Const txtSynTimDat As Integer = 23 'synchronize time and date
    Public Const txtWriTim As Integer = 24 'write timezones
    Public Const txtWriHol As Integer = 25 'write holidays
    Public Const txtWriVac As Integer = 26 'write vacations
    Public Const txtReaEvt As Integer = 27 'read events
    ''' <summary>
    ''' txtProgSPS (28) and obgProgSPS (95) share a stem but are distinct identifiers in different
    ''' groups; the prefix decides which entry is meant.
    ''' </summary>
    Public Const txtProgSPS As Integer = 28
    Public Const txtWriTrd As Integer = 29 'write transponder
    Public Const txtSound As Integer = 30 'sound
    Public Const txtIrPort As Integer = 31 'irport
    Public Const txtAutomatic As Integer = 32 'automatic
    Public Const txtDeviceType As Integer = 33
    Public Const txtTransponderType As Integer = 34 'transponder type
    Public Const txtDeviceNumber As Integer = 35 'device number
    Public Const txtDeviceVersion As Integer = 36
    Public Const txtShoTrd As Integer = 37
    Public Const txtShoAll As Integer = 38 'show all events
    Public Const txtNotFound As Integer = 39 'not found
    Public Const txtMode As Integer = 40 'mode
    Public Const txtFrom As Integer = 41 'from
    Public Const txtTo As Integer = 42 'to
    Public Const txtReaInEvt As Integer = 43
    ''' <summary>
    ''' txtIrPortNotOpen 44 and obgIrNotOpen 71 are two separate identifiers for similarly named
    ''' messages. txtIrPort 31 and txtIrPortAddress 596 are separate from both.
    ''' </summary>
    Public Const txtIrPortNotOpen As Integer = 44
    Public Const txtBadConnection As Integer = 45 'bad connection
    Public Const txtOutput As Integer = 46 'output
    Public Const txtInput As Integer = 47 'input
    Public Const txtNr As Integer = 48 'nr
    Public Const txtStop As Integer = 49
    Public Const txtBeam As Integer = 50
    Public Const txtFirmware As Integer = 51 'firmware
    Public Const txtNew As Integer = 52 'new
    Public Const txtDescription As Integer = 53 'description
    Public Const txtDevID As Integer = 54 'device id
    Public Const txtTrdID As Integer = 55 'transponder id
    Public Const txtBadInput As Integer = 56
    Public Const txtSaveChangesFirst As Integer = 57 'save changes first
    Public Const txtShowEventsNow As Integer = 58 'show new events? yes, no
    Public Const txtFirstname As Integer = 59 'firstname
    Public Const txtSurname As Integer = 60 'surname
    Public Const txtNA As Integer = 61 'N/A
    Public Const txtNone As Integer = 62 'none
    Public Const txtQuit As Integer = 63 'quit
    Public Const txtPCSerialOk As Integer = 64
    Public Const txtFeatures As Integer = 65 'features
    Public Const txtEnterCDkey As Integer = 66
    Public Const txtShowAllEvts As Integer = 67 'retriveing events from 01.01.1980
    Public Const txtShowEvts As Integer = 68 'retriving events from #####
    ''' <summary>
    ''' This is the last identifier before the message-box group. The next constant, obgNoSerial, is
    ''' 70, so the change of prefix from txt to obg does not restart the count; prefixes are not
    ''' separate number spaces.
    ''' </summary>
    Public Const txtDeleteEvt As Integer = 69 'delete events

    'MESSAGES BOX
    Public Const obgNoSerial As Integer = 70 'no obg serial port nr set
    Public Const obgIrNotOpen As Integer = 71 'irport not open
    Public Const obgErrors As Integer = 72 'errors
    Public Const obgAreYouThere As Integer = 73 'are you there?
    ''' <summary>
    ''' obgYes 74 and obgNo 75 are separate from txtYes 190 and txtNo 191 further down, so choosing
    ''' one pair or the other selects different entries even though the words match.
    ''' </summary>
    Public Const obgYes As Integer = 74 'yes
    Public Const obgNo As Integer = 75 'no
    Public Const obgIAm As Integer = 76 'I am
    Public Const obgNoResponse As Integer = 77 'no response
    Public Const obgCheckIr As Integer = 78
    Public Const obgCheckAuth As Integer = 79
    Public Const obgNoDataForDevice As Integer = 80 'no data for device
    Public Const obgSetDate As Integer = 81 'set date
    Public Const obgSetTime As Integer = 82 'set time
    Public Const obgFailedTimDat As Integer = 83
    Public Const obgSuccess As Integer = 84 'success
    Public Const obgFailed As Integer = 85 'failed
    Public Const obgDeniedByEls As Integer = 86 'denied by elspro?
    Public Const obgBufferOverflow As Integer = 87 'buffer overflow
    ''' <summary>
    ''' obgOK is 88, while txt_OK is 570 and sits next to txt_Cancel 569; the three are distinct
    ''' identifiers.
    ''' </summary>
    Public Const obgOK As Integer = 88 'ok
    Public Const obgTranspondersWritten As Integer = 89 'transponders written
    Public Const obgReadingEvents As Integer = 90 ''reading events please wait
    Public Const obgErrReadingEvent As Integer = 91 'error reading events
    Public Const obgFinished As Integer = 92 'finished
    Public Const obgPlayItAgain As Integer = 93 'play it again?
    Public Const obgErrorSpsFile As Integer = 94
    Public Const obgProgSPS As Integer = 95 'programming sps file 207777_booking.sps
    Public Const obgTrdSearch As Integer = 96 'transponder search completed
    Public Const obgTrdSort As Integer = 97 'transponder sort completed
    Public Const obgUnknown As Integer = 98 'unknown device type
    ''' <summary>
    ''' The three transponder-limit messages are numbered 99, 100 and 101 for the 3000, 300 and 1000
    ''' variants, so their order is not by size. Refer to each by name rather than by an offset from
    ''' this one.
    ''' </summary>
    Public Const obgTooManyTransponders3000 As Integer = 99 'destroyed 2800,too many transponders
    Public Const obgTooManyTransponders300 As Integer = 100
    Public Const obgTooManyTransponders1000 As Integer = 101 'destroyed 900,too many transponder
    Public Const obgProgButPara As Integer = 102 'programming but parameter is off

    'PROGRESSBAR
    Public Const txtSeekingForELSP As Integer = 103 'seeking for els pro
    ''' <summary>
    ''' The progress-bar messages occupy 103 to 105, directly after obgProgButPara 102.
    ''' </summary>
    Public Const txtSeekingForProtAndGuard As Integer = 104
    Public Const txtSeekingForActIr220L As Integer = 105 'seeking for actualized ir220l

    'SERVICEREPORT ENGLISH
    Public Const txt_SR2 As Integer = 106 'hidde in /// , pic###.jpg, reader-reader2.txt, serial low -high -key,
    Public Const txt_Servicereport As Integer = 107 'servicereport /// , pic###.jpg, reader-reader2.txt, serial low -high -key,
    Public Const txt_AddDevice_IR As Integer = 108 'add device to system/// , pic###.jpg, reader-reader2.txt, serial low -high -key,
    Public Const txt_AddDevice_ELSPro As Integer = 109 'add device xxxxxx, ports xxx xxx and with master name: xyz, use default cd key) to system
    ''' <summary>
    ''' The three authentication example lines are consecutive, 110 to 112, so txt_Authenicate1 + (k
    ''' - 1) gives part k for k from 1 to 3, e.g. part 3 = 110 + 2 = 112.
    ''' </summary>
    Public Const txt_Authenicate1 As Integer = 110 'auth example with two devices
    Public Const txt_Authenicate2 As Integer = 111 'auth example with two devices
    Public Const txt_Authenicate3 As Integer = 112 'auth example with two devices
    ''' <summary>
    ''' The stateN labels in the trailing comments map to identifiers with an offset that shifts.
    ''' States 1 to 3 are 112 + n (state3 = 115), but txtPleaseWait takes 116 without a state label,
    ''' so states 4 to 22 are 113 + n, e.g. state11 = 124 and state22 = 135.
    ''' </summary>
    Public Const txtNoRFWakeUpCard As Integer = 113 'state1
    Public Const txtBatteryResetCard As Integer = 114 'state2
    Public Const txtNoOtherSpecialCard As Integer = 115 'state3
    Public Const txtPleaseWait As Integer = 116
    Public Const txtWaitRFBroadcast As Integer = 117 'state4
    Public Const txtWakeUpDevice As Integer = 118 'state5
    Public Const txtBlueLEDflashs As Integer = 119 'state6
    Public Const txtAuthentificationOk As Integer = 120 'state7
    Public Const txt_Device As Integer = 121 'state8
    Public Const txt_RFStickNotFound As Integer = 122 'state9
    Public Const txt_CmdInterpretionError As Integer = 123 'state10
    Public Const txt_AuthenticationNotDone As Integer = 124 'state11
    Public Const txt_DateTime As Integer = 125 'state12
    Public Const txt_ProgELSPro As Integer = 126 'state13
    Public Const txt_NoIfOtherDevices As Integer = 127 'state14
    Public Const txt_CreateServiceReportELSPro As Integer = 128 'state15
    Public Const txt_PerformELSProAuthenication As Integer = 129 'state16
    Public Const txt_ReadELSProEvents As Integer = 130 'state17
    Public Const txt_NotExecutedAsAdmin As Integer = 131 'state18
    Public Const txt_BodyNo As Integer = 132 'state19
    Public Const txt_LengthOutside As Integer = 133 'state20
    Public Const txt_LengthInside As Integer = 134 'state21

    ''' <summary>
    ''' A blank line separates this from state21, yet 135 follows 134 directly. Blank lines only
    ''' group constants visually and never skip a number, and because every value is a literal,
    ''' deleting or moving a line renumbers nothing else.
    ''' </summary>
    Public Const txtPCClientReady As Integer = 135 'state22
    Public Const txtAuthELSP As Integer = 136
    Public Const txtAuth_PROT_GUARD As Integer = 137
    Public Const txtAuth_ELS_PRO As Integer = 138

    Public Const txtCleanPDA As Integer = 139 'clean pda menu
    Public Const txtBackup As Integer = 140
    Public Const txtRestore As Integer = 141
    Public Const txtNotImplementedYet As Integer = 142 'not yet implemented
    Public Const txtErasePDA As Integer = 143
    Public Const txtFull As Integer = 144
    Public Const txtEEPROM As Integer = 145

    Public Const txtReaAuthErr As Integer = 146
    Public Const txtAuthRetry As Integer = 147
    Public Const txtAuthBeep As Integer = 148

    Public Const txtDatabase As Integer = 149
    ''' <summary>
    ''' The weekday names run Monday first, 150 to 156, so txtMon + d gives day d for d = 0 (Monday)
    ''' to 6 (Sunday), e.g. Thursday = 150 + 3 = 153. A day number that counts Sunday as 0 would
    ''' land Sunday on 150, which is Monday here, so it must be shifted first.
    ''' </summary>
    Public Const txtMon As Integer = 150
    Public Const txtTue As Integer = 151
    Public Const txtWed As Integer = 152
    Public Const txtThu As Integer = 153
    Public Const txtFri As Integer = 154
    Public Const txtSat As Integer = 155
    Public Const txtSun As Integer = 156
    Public Const txtCannotChangeTim As Integer = 157 'cannot change timezone #1 "always"
    Public Const txtPreDefTim32 As Integer = 158
    Public Const txtShoDev As Integer = 159
    Public Const txtModePass As Integer = 160

    ''' <summary>
    ''' The mode names are split into two runs: txtModePass 160, txtModeCrypt 161 and txtModeAny 162
    ''' here, and txtModePublic 501 and txtModeAuth 502 much later. No single offset covers all
    ''' five.
    ''' </summary>
    Public Const txtModeCrypt As Integer = 161
    Public Const txtModeAny As Integer = 162
    Public Const txtValid As Integer = 163
    Public Const txtSPSfileNotFound As Integer = 164
    Public Const txtTrdOn As Integer = 165
    Public Const txtTrdOff As Integer = 166
    ''' <summary>
    ''' The names from txtHitag1 to txtEM2 are consecutive, 167 to 171. txtHitagS is 500, outside
    ''' this run, so counting from txtHitag1 reaches only these five.
    ''' </summary>
    Public Const txtHitag1 As Integer = 167
    Public Const txtHitag2 As Integer = 168
    Public Const txtDeister As Integer = 169
    Public Const txtEM1 As Integer = 170
    Public Const txtEM2 As Integer = 171

    ''' <summary>
    ''' The sub-prefixed constants are not one run. subDetails 172 to subRemToDo 180 are
    ''' consecutive, then txtNoDevSelected 181 and txtDelDevice 182 come before subSpecialFunction
    ''' 183.
    ''' </summary>
    Public Const subDetails As Integer = 172
    Public Const subEdit As Integer = 173
    Public Const subDelete As Integer = 174
    Public Const subSelectAll As Integer = 175
    Public Const subDeselectAll As Integer = 176
    Public Const subShowDetails1 As Integer = 177
    Public Const subChangeTimezone As Integer = 178
    Public Const subActToDo As Integer = 179
    Public Const subRemToDo As Integer = 180
    ''' <summary>
    ''' txtNoDevSelected 181 has a transponder counterpart, txtNoTrdSelected, at 223; the two are
    ''' not adjacent.
    ''' </summary>
    Public Const txtNoDevSelected As Integer = 181
    Public Const txtDelDevice As Integer = 182
    Public Const subSpecialFunction As Integer = 183
    ''' <summary>
    ''' txtSummary 184 is followed by the added, unchanged and removed messages at 185, 186 and 187,
    ''' in that order.
    ''' </summary>
    Public Const txtSummary As Integer = 184 'summary
    Public Const txtTRDadded As Integer = 185 'transponders added
    Public Const txtTRDunchanged As Integer = 186
    Public Const txtTRDremoved As Integer = 187 'transponders removed
    Public Const txtShallNewDeviceBeEdited As Integer = 188
    Public Const txtNewData As Integer = 189
    Public Const txtYes As Integer = 190
    Public Const txtNo As Integer = 191
    Public Const txt_NormalType As Integer = 192
    Public Const txt_ExtendedType As Integer = 193
    Public Const txt_Standard As Integer = 194 'not used
    ''' <summary>
    ''' txtModule 195 is followed by its master, slave and none variants at 196, 197 and 198.
    ''' </summary>
    Public Const txtModule As Integer = 195 'module
    Public Const txtModuleM As Integer = 196 'module: master
    Public Const txtModuleS As Integer = 197 'module: slave
    Public Const txtModuleNone As Integer = 198
    Public Const txtSec As Integer = 199
    ''' <summary>
    ''' txtTimeParameter1 to txtTimeParameter4 are consecutive, 200 to 203, so parameter k is 199 +
    ''' k, e.g. parameter 3 = 202. txtSec 199, just before them, therefore is not a parameter 0.
    ''' </summary>
    Public Const txtTimeParameter1 As Integer = 200 'max time
    Public Const txtTimeParameter2 As Integer = 201 'schließzeit
    Public Const txtTimeParameter3 As Integer = 202 'min time
    Public Const txtTimeParameter4 As Integer = 203 'vorwarnzeit
    Public Const txtSPSconfig As Integer = 204 'sps configuration
    Public Const txtSaveConfig As Integer = 205 'save configuration first?
    Public Const txtSPS As Integer = 206 'programmable program
    Public Const txtAuthorized As Integer = 207
    Public Const txtNotAuthorized As Integer = 208
    Public Const txtChangedTransponders As Integer = 209
    Public Const txtChangedTimezone As Integer = 210
    Public Const txtShallReadInTransponders As Integer = 211
    Public Const txtShallReadInTranspondersOld As Integer = 212
    ''' <summary>
    ''' These transponder-limit messages run 213 to 216: one for the ELSP variant, then the 1000,
    ''' 500 and 300 variants in falling order. This differs from the obgTooManyTransponders run at
    ''' 99 to 101.
    ''' </summary>
    Public Const txtTooManyElspTransponders As Integer = 213
    Public Const txtTooManyElsTransponders1000 As Integer = 214
    Public Const txtTooManyElsTransponders500 As Integer = 215
    Public Const txtTooManyElsTransponders300 As Integer = 216

    ''' <summary>
    ''' txtSaveChanges 217 is distinct from txtSaveChangesFirst 57 and txtSaveConfig 205.
    ''' </summary>
    Public Const txtSaveChanges As Integer = 217 'save changes
    Public Const txtWrongInterval As Integer = 218 'wrong interval
    Public Const txtIntervalSet As Integer = 219 'interval is set
    Public Const txtEditTimezones As Integer = 220 'edit timezones
    ''' <summary>
    ''' txtWrongHolInterval 221 is a separate identifier from txtWrongInterval 218, even though both
    ''' trailing comments read the same.
    ''' </summary>
    Public Const txtWrongHolInterval As Integer = 221 'wrong interval
    Public Const txtDelTransponder As Integer = 222
    Public Const txtNoTrdSelected As Integer = 223
    Public Const txtTransponderTypus As Integer = 224
    Public Const txtTransponderFunction As Integer = 225
    ''' <summary>
    ''' txtTransponderNormal 226, txtTransponderPOpen 227 and txtTransponderPClose 228 sit right
    ''' after the typus and function labels at 224 and 225.
    ''' </summary>
    Public Const txtTransponderNormal As Integer = 226
    Public Const txtTransponderPOpen As Integer = 227
    Public Const txtTransponderPClose As Integer = 228

    Public Const txtChangedDevices As Integer = 229
    Public Const txtNoProgCard As Integer = 230
    Public Const txtNoMasterCard As Integer = 231
    ''' <summary>
    ''' txtShallNewTransponderBeEdited 232 and txtShallOldTransponderBeEdited 233 are adjacent; the
    ''' device counterpart, txtShallNewDeviceBeEdited, is 188.
    ''' </summary>
    Public Const txtShallNewTransponderBeEdited As Integer = 232
    Public Const txtShallOldTransponderBeEdited As Integer = 233
    Public Const txtNoRFCard As Integer = 234
    Public Const txtPWwrong As Integer = 235
    Public Const txtEnterPW As Integer = 236
    Public Const txtPEsNotMatch As Integer = 237
    Public Const txtEnterNewPW As Integer = 238
    Public Const txtEnterNewPW2 As Integer = 239
    Public Const txtPWdeleted As Integer = 240

    Public Const txtPW As Integer = 241
    Public Const txtPWtoLong As Integer = 242
    Public Const txtNoPW As Integer = 243
    ''' <summary>
    ''' The 256 event constants run from ELSP_event0 = 244 to ELSP_event255 = 499, so ELSP_eventN
    ''' equals 244 + N for every N from 0 to 255, the full range a single byte can hold. For
    ''' example, event code 17 gives 244 + 17 = 261, the value of ELSP_event17.
    ''' </summary>
    Public Const ELSP_event0 As Integer = 244
    Public Const ELSP_event1 As Integer = 245
    Public Const ELSP_event2 As Integer = 246
    Public Const ELSP_event3 As Integer = 247
    Public Const ELSP_event4 As Integer = 248
    Public Const ELSP_event5 As Integer = 249
    Public Const ELSP_event6 As Integer = 250
    Public Const ELSP_event7 As Integer = 251
    Public Const ELSP_event8 As Integer = 252
    Public Const ELSP_event9 As Integer = 253
    Public Const ELSP_event10 As Integer = 254
    Public Const ELSP_event11 As Integer = 255
    Public Const ELSP_event12 As Integer = 256
    Public Const ELSP_event13 As Integer = 257
    Public Const ELSP_event14 As Integer = 258
    Public Const ELSP_event15 As Integer = 259
    Public Const ELSP_event16 As Integer = 260
    Public Const ELSP_event17 As Integer = 261
    Public Const ELSP_event18 As Integer = 262
    Public Const ELSP_event19 As Integer = 263
    Public Const ELSP_event20 As Integer = 264
    Public Const ELSP_event21 As Integer = 265
    Public Const ELSP_event22 As Integer = 266
    Public Const ELSP_event23 As Integer = 267
    Public Const ELSP_event24 As Integer = 268
    Public Const ELSP_event25 As Integer = 269
    Public Const ELSP_event26 As Integer = 270
    Public Const ELSP_event27 As Integer = 271
    Public Const ELSP_event28 As Integer = 272
    Public Const ELSP_event29 As Integer = 273
    Public Const ELSP_event30 As Integer = 274
    Public Const ELSP_event31 As Integer = 275
    Public Const ELSP_event32 As Integer = 276
    Public Const ELSP_event33 As Integer = 277
    Public Const ELSP_event34 As Integer = 278
    Public Const ELSP_event35 As Integer = 279
    Public Const ELSP_event36 As Integer = 280
    Public Const ELSP_event37 As Integer = 281
    Public Const ELSP_event38 As Integer = 282
    Public Const ELSP_event39 As Integer = 283
    Public Const ELSP_event40 As Integer = 284
    Public Const ELSP_event41 As Integer = 285
    Public Const ELSP_event42 As Integer = 286
    Public Const ELSP_event43 As Integer = 287
    Public Const ELSP_event44 As Integer = 288
    Public Const ELSP_event45 As Integer = 289
    Public Const ELSP_event46 As Integer = 290
    Public Const ELSP_event47 As Integer = 291
    Public Const ELSP_event48 As Integer = 292
    Public Const ELSP_event49 As Integer = 293
    Public Const ELSP_event50 As Integer = 294
    Public Const ELSP_event51 As Integer = 295
    Public Const ELSP_event52 As Integer = 296
    Public Const ELSP_event53 As Integer = 297
    Public Const ELSP_event54 As Integer = 298
    Public Const ELSP_event55 As Integer = 299
    Public Const ELSP_event56 As Integer = 300
    Public Const ELSP_event57 As Integer = 301
    Public Const ELSP_event58 As Integer = 302
    Public Const ELSP_event59 As Integer = 303
    Public Const ELSP_event60 As Integer = 304
    Public Const ELSP_event61 As Integer = 305
    Public Const ELSP_event62 As Integer = 306
    Public Const ELSP_event63 As Integer = 307
    Public Const ELSP_event64 As Integer = 308
    Public Const ELSP_event65 As Integer = 309
    Public Const ELSP_event66 As Integer = 310
    Public Const ELSP_event67 As Integer = 311
    Public Const ELSP_event68 As Integer = 312
    Public Const ELSP_event69 As Integer = 313
    Public Const ELSP_event70 As Integer = 314
    Public Const ELSP_event71 As Integer = 315
    Public Const ELSP_event72 As Integer = 316
    Public Const ELSP_event73 As Integer = 317
    Public Const ELSP_event74 As Integer = 318
    Public Const ELSP_event75 As Integer = 319
    Public Const ELSP_event76 As Integer = 320
    Public Const ELSP_event77 As Integer = 321
    Public Const ELSP_event78 As Integer = 322
    Public Const ELSP_event79 As Integer = 323
    Public Const ELSP_event80 As Integer = 324
    Public Const ELSP_event81 As Integer = 325
    Public Const ELSP_event82 As Integer = 326
    Public Const ELSP_event83 As Integer = 327
    Public Const ELSP_event84 As Integer = 328
    Public Const ELSP_event85 As Integer = 329
    Public Const ELSP_event86 As Integer = 330
    Public Const ELSP_event87 As Integer = 331
    Public Const ELSP_event88 As Integer = 332
    Public Const ELSP_event89 As Integer = 333
    Public Const ELSP_event90 As Integer = 334
    Public Const ELSP_event91 As Integer = 335
    Public Const ELSP_event92 As Integer = 336
    Public Const ELSP_event93 As Integer = 337
    Public Const ELSP_event94 As Integer = 338
    Public Const ELSP_event95 As Integer = 339
    Public Const ELSP_event96 As Integer = 340
    Public Const ELSP_event97 As Integer = 341
    Public Const ELSP_event98 As Integer = 342
    Public Const ELSP_event99 As Integer = 343
    Public Const ELSP_event100 As Integer = 344
    Public Const ELSP_event101 As Integer = 345
    Public Const ELSP_event102 As Integer = 346
    Public Const ELSP_event103 As Integer = 347
    Public Const ELSP_event104 As Integer = 348
    Public Const ELSP_event105 As Integer = 349
    Public Const ELSP_event106 As Integer = 350
    Public Const ELSP_event107 As Integer = 351
    Public Const ELSP_event108 As Integer = 352
    Public Const ELSP_event109 As Integer = 353
    Public Const ELSP_event110 As Integer = 354
    Public Const ELSP_event111 As Integer = 355
    Public Const ELSP_event112 As Integer = 356
    Public Const ELSP_event113 As Integer = 357
    Public Const ELSP_event114 As Integer = 358
    Public Const ELSP_event115 As Integer = 359
    Public Const ELSP_event116 As Integer = 360
    Public Const ELSP_event117 As Integer = 361
    Public Const ELSP_event118 As Integer = 362
    Public Const ELSP_event119 As Integer = 363
    Public Const ELSP_event120 As Integer = 364
    Public Const ELSP_event121 As Integer = 365
    Public Const ELSP_event122 As Integer = 366
    Public Const ELSP_event123 As Integer = 367
    Public Const ELSP_event124 As Integer = 368
    Public Const ELSP_event125 As Integer = 369
    Public Const ELSP_event126 As Integer = 370
    Public Const ELSP_event127 As Integer = 371
    ''' <summary>
    ''' At the middle of the block, 244 + 128 = 372, so the offset holds throughout. Inserting a
    ''' constant anywhere inside the block would break the 244 + N rule for every later event.
    ''' </summary>
    Public Const ELSP_event128 As Integer = 372
    Public Const ELSP_event129 As Integer = 373
    Public Const ELSP_event130 As Integer = 374
    Public Const ELSP_event131 As Integer = 375
    Public Const ELSP_event132 As Integer = 376
    Public Const ELSP_event133 As Integer = 377
    Public Const ELSP_event134 As Integer = 378
    Public Const ELSP_event135 As Integer = 379
    Public Const ELSP_event136 As Integer = 380
    Public Const ELSP_event137 As Integer = 381
    Public Const ELSP_event138 As Integer = 382
    Public Const ELSP_event139 As Integer = 383
    Public Const ELSP_event140 As Integer = 384
    Public Const ELSP_event141 As Integer = 385
    Public Const ELSP_event142 As Integer = 386
    Public Const ELSP_event143 As Integer = 387
    Public Const ELSP_event144 As Integer = 388
    Public Const ELSP_event145 As Integer = 389
    Public Const ELSP_event146 As Integer = 390
    Public Const ELSP_event147 As Integer = 391
    Public Const ELSP_event148 As Integer = 392
    Public Const ELSP_event149 As Integer = 393
    Public Const ELSP_event150 As Integer = 394
    Public Const ELSP_event151 As Integer = 395
    Public Const ELSP_event152 As Integer = 396
    Public Const ELSP_event153 As Integer = 397
    Public Const ELSP_event154 As Integer = 398
    Public Const ELSP_event155 As Integer = 399
    Public Const ELSP_event156 As Integer = 400
    Public Const ELSP_event157 As Integer = 401
    Public Const ELSP_event158 As Integer = 402
    Public Const ELSP_event159 As Integer = 403
    Public Const ELSP_event160 As Integer = 404
    Public Const ELSP_event161 As Integer = 405
    Public Const ELSP_event162 As Integer = 406
    Public Const ELSP_event163 As Integer = 407
    Public Const ELSP_event164 As Integer = 408
    Public Const ELSP_event165 As Integer = 409
    Public Const ELSP_event166 As Integer = 410
    Public Const ELSP_event167 As Integer = 411
    Public Const ELSP_event168 As Integer = 412
    Public Const ELSP_event169 As Integer = 413
    Public Const ELSP_event170 As Integer = 414
    Public Const ELSP_event171 As Integer = 415
    Public Const ELSP_event172 As Integer = 416
    Public Const ELSP_event173 As Integer = 417
    Public Const ELSP_event174 As Integer = 418
    Public Const ELSP_event175 As Integer = 419
    Public Const ELSP_event176 As Integer = 420
    Public Const ELSP_event177 As Integer = 421
    Public Const ELSP_event178 As Integer = 422
    Public Const ELSP_event179 As Integer = 423
    Public Const ELSP_event180 As Integer = 424
    Public Const ELSP_event181 As Integer = 425
    Public Const ELSP_event182 As Integer = 426
    Public Const ELSP_event183 As Integer = 427
    Public Const ELSP_event184 As Integer = 428
    Public Const ELSP_event185 As Integer = 429
    Public Const ELSP_event186 As Integer = 430
    Public Const ELSP_event187 As Integer = 431
    Public Const ELSP_event188 As Integer = 432
    Public Const ELSP_event189 As Integer = 433
    Public Const ELSP_event190 As Integer = 434
    Public Const ELSP_event191 As Integer = 435
    Public Const ELSP_event192 As Integer = 436
    Public Const ELSP_event193 As Integer = 437
    Public Const ELSP_event194 As Integer = 438
    Public Const ELSP_event195 As Integer = 439
    Public Const ELSP_event196 As Integer = 440
    Public Const ELSP_event197 As Integer = 441
    Public Const ELSP_event198 As Integer = 442
    Public Const ELSP_event199 As Integer = 443
    Public Const ELSP_event200 As Integer = 444
    Public Const ELSP_event201 As Integer = 445
    Public Const ELSP_event202 As Integer = 446
    Public Const ELSP_event203 As Integer = 447
    Public Const ELSP_event204 As Integer = 448
    Public Const ELSP_event205 As Integer = 449
    Public Const ELSP_event206 As Integer = 450
    Public Const ELSP_event207 As Integer = 451
    Public Const ELSP_event208 As Integer = 452
    Public Const ELSP_event209 As Integer = 453
    Public Const ELSP_event210 As Integer = 454
    Public Const ELSP_event211 As Integer = 455
    Public Const ELSP_event212 As Integer = 456
    Public Const ELSP_event213 As Integer = 457
    Public Const ELSP_event214 As Integer = 458
    Public Const ELSP_event215 As Integer = 459
    Public Const ELSP_event216 As Integer = 460
    Public Const ELSP_event217 As Integer = 461
    Public Const ELSP_event218 As Integer = 462
    Public Const ELSP_event219 As Integer = 463
    Public Const ELSP_event220 As Integer = 464
    Public Const ELSP_event221 As Integer = 465
    Public Const ELSP_event222 As Integer = 466
    Public Const ELSP_event223 As Integer = 467
    Public Const ELSP_event224 As Integer = 468
    Public Const ELSP_event225 As Integer = 469
    Public Const ELSP_event226 As Integer = 470
    Public Const ELSP_event227 As Integer = 471
    Public Const ELSP_event228 As Integer = 472
    Public Const ELSP_event229 As Integer = 473
    Public Const ELSP_event230 As Integer = 474
    Public Const ELSP_event231 As Integer = 475
    Public Const ELSP_event232 As Integer = 476
    Public Const ELSP_event233 As Integer = 477
    Public Const ELSP_event234 As Integer = 478
    Public Const ELSP_event235 As Integer = 479
    Public Const ELSP_event236 As Integer = 480
    Public Const ELSP_event237 As Integer = 481
    Public Const ELSP_event238 As Integer = 482
    Public Const ELSP_event239 As Integer = 483
    Public Const ELSP_event240 As Integer = 484
    Public Const ELSP_event241 As Integer = 485
    Public Const ELSP_event242 As Integer = 486
    Public Const ELSP_event243 As Integer = 487
    Public Const ELSP_event244 As Integer = 488
    Public Const ELSP_event245 As Integer = 489
    Public Const ELSP_event246 As Integer = 490
    Public Const ELSP_event247 As Integer = 491
    Public Const ELSP_event248 As Integer = 492
    Public Const ELSP_event249 As Integer = 493
    Public Const ELSP_event250 As Integer = 494
    Public Const ELSP_event251 As Integer = 495
    Public Const ELSP_event252 As Integer = 496
    Public Const ELSP_event253 As Integer = 497
    Public Const ELSP_event254 As Integer = 498
    ''' <summary>
    ''' ELSP_event255 = 499 ends the block, and the next value, 500, is txtHitagS. An event number
    ''' above 255 added to ELSP_event0 therefore yields an unrelated message rather than an event.
    ''' </summary>
    Public Const ELSP_event255 As Integer = 499
    Public Const txtHitagS As Integer = 500
    Public Const txtModePublic As Integer = 501
    Public Const txtModeAuth As Integer = 502
    Public Const txtParam As Integer = 503
    Public Const txtParamShort As Integer = 504
    Public Const txtResetSPSfailed As Integer = 505
    Public Const txt_LoginFailed As Integer = 506
    Public Const txt_AuthDone As Integer = 507

    ''' <summary>
    ''' txtSeekingForELS 508 is separate from the progress-bar seeking messages at 103 to 105;
    ''' txtGoOnWithELS and txtELSAuthDone follow at 509 and 510.
    ''' </summary>
    Public Const txtSeekingForELS As Integer = 508
    Public Const txtGoOnWithELS As Integer = 509
    Public Const txtELSAuthDone As Integer = 510
    Public Const txtSure As Integer = 511

    Public Const txtExtReader As Integer = 512
    Public Const txtExtReaderBad As Integer = 513
    Public Const txtSoftReset As Integer = 514

    Public Const txtExportEvents As Integer = 515
    Public Const txtExportError As Integer = 516

    Public Const txt_ConnectionGood As Integer = 517
    Public Const txt_ConnectionTest As Integer = 518
    Public Const txt_ConnectionDropped As Integer = 519

    Public Const txt_BothSided As Integer = 520

    Public Const txt_Radio_RF As Integer = 521 'NEW FOR V53
    ''' <summary>
    ''' txt_BothSided 520 and txt_BothSided_RF 522 are two distinct identifiers, with txt_Radio_RF
    ''' 521 between them.
    ''' </summary>
    Public Const txt_BothSided_RF As Integer = 522  ' NEW FOR V53
    Public Const txt_Prot_Basic As Integer = 523
    Public Const txt_Prot_BPlus As Integer = 524

    ''' <summary>
    ''' txt_DBMODE 525 precedes the three choices txt_DBConv 526, txt_DBIndexed 527 and
    ''' txt_DBIntelligent 528.
    ''' </summary>
    Public Const txt_DBMODE As Integer = 525
    Public Const txt_DBConv As Integer = 526
    Public Const txt_DBIndexed As Integer = 527
    Public Const txt_DBIntelligent As Integer = 528

    Public Const txt_ClutchOpenTime As Integer = 529
    Public Const txt_OpenTZ As Integer = 530
    Public Const txt_SpecialFunction As Integer = 531

    Public Const txt_4EyesPrinciple As Integer = 532
    Public Const txt_AntiPassBack As Integer = 533
    Public Const txt_ProgBlackList As Integer = 534

    Public Const txtSerialUpdate As Integer = 535
    Public Const txtUpdateValidity As Integer = 536
    ''' <summary>
    ''' txtBattery 537 and txtBatteryWarning 538 are adjacent, while txt_BattSaveMode is 595 and
    ''' txt_WeeklyBatteryDepassivation is 619.
    ''' </summary>
    Public Const txtBattery As Integer = 537
    Public Const txtBatteryWarning As Integer = 538

    ''' <summary>
    ''' The protector variants are 539 to 542 (plain, online, BS, BS online). The guardian pair sits
    ''' far later, at 611 and 612.
    ''' </summary>
    Public Const txt_Protector As Integer = 539
    Public Const txt_Prot_online As Integer = 540
    Public Const txt_Prot_BS As Integer = 541
    Public Const txt_Prot_BS_online As Integer = 542

    ''' <summary>
    ''' These timezone messages, 543 to 548, are separate from txtTimezones 6, txtTimezone 7,
    ''' txtChangedTimezone 210 and txtEditTimezones 220.
    ''' </summary>
    Public Const txt_TimezonesInt As Integer = 543
    Public Const txt_Timezones23without1 As Integer = 544
    Public Const txt_Timezones3without2 As Integer = 545
    Public Const txt_TimezonesFromTo As Integer = 546
    Public Const txt_TimezonesBadIntOrder As Integer = 547
    Public Const txt_TimezonesDelAll As Integer = 548

    ''' <summary>
    ''' The Rfconf run starts here at 549 and continues up to txt_Rfconf_Prot_Read 594. The general
    ''' txt_Cancel 569 and txt_OK 570 sit inside it.
    ''' </summary>
    Public Const txt_Rfconf_IN_X As Integer = 549
    Public Const txt_Rfconf_IN_NONE As Integer = 550
    Public Const txt_Rfconf_OUT_NONE As Integer = 551

    Public Const txt_Rfconf_IN_X_PRECON As Integer = 552 'PRECONFIGURED (WRITE ONLY)
    Public Const txt_Rfconf_IN_X_SPEC As Integer = 553 'SPECIAL FUNCTION (WRITE ONLY) ....

    Public Const txt_Rfconf_OUT_SPEC As Integer = 554 ' = "special function"
    Public Const txt_Rfconf_OUT_TIME As Integer = 555 ' = "open time [s]:"
    Public Const txt_Rfconf_MAX_OPEN As Integer = 556 ' = "max opened:"

    Public Const txt_Rfconf_OUT As Integer = 557

    Public Const txt_Rfconf_CONFIG As Integer = 558

    ''' <summary>
    ''' The NO and NC labels come as four static and dynamic variants, 559 to 562, followed by the
    ''' plain NO 563 and NC 564.
    ''' </summary>
    Public Const txt_Rfconf_NO_static As Integer = 559
    Public Const txt_Rfconf_NO_dyn As Integer = 560
    Public Const txt_Rfconf_NC_static As Integer = 561
    Public Const txt_Rfconf_NC_dyn As Integer = 562
    Public Const txt_Rfconf_NO As Integer = 563
    Public Const txt_Rfconf_NC As Integer = 564

    Public Const txt_Rfconf_LoadFromFile As Integer = 565
    Public Const txt_Rfconf_SaveToFile As Integer = 566

    Public Const txt_Rfconf_ReadConf_X As Integer = 567
    Public Const txt_Rfconf_WriteConf As Integer = 568
    Public Const txt_Cancel As Integer = 569
    Public Const txt_OK As Integer = 570

    ''' <summary>
    ''' The suffix of each input function constant is a two-digit hexadecimal code, and the value is
    ''' 570 plus that code. So 01 gives 571, 0A (ten) gives 580 and 0C (twelve) gives 582; codes 00
    ''' and above 0C have no constant here.
    ''' </summary>
    Public Const txt_Rfconf_FUNC_IN_01 As Integer = 571
    Public Const txt_Rfconf_FUNC_IN_02 As Integer = 572
    Public Const txt_Rfconf_FUNC_IN_03 As Integer = 573
    Public Const txt_Rfconf_FUNC_IN_04 As Integer = 574
    Public Const txt_Rfconf_FUNC_IN_05 As Integer = 575
    Public Const txt_Rfconf_FUNC_IN_06 As Integer = 576
    Public Const txt_Rfconf_FUNC_IN_07 As Integer = 577
    Public Const txt_Rfconf_FUNC_IN_08 As Integer = 578
    Public Const txt_Rfconf_FUNC_IN_09 As Integer = 579
    Public Const txt_Rfconf_FUNC_IN_0A As Integer = 580
    Public Const txt_Rfconf_FUNC_IN_0B As Integer = 581
    Public Const txt_Rfconf_FUNC_IN_0C As Integer = 582

    ''' <summary>
    ''' The output function constants follow 583 plus the hexadecimal suffix for 00 to 06, so 00 is
    ''' 583 and 06 is 589.
    ''' </summary>
    Public Const txt_Rfconf_FUNC_OUT_00 As Integer = 583
    Public Const txt_Rfconf_FUNC_OUT_01 As Integer = 584
    Public Const txt_Rfconf_FUNC_OUT_02 As Integer = 585
    Public Const txt_Rfconf_FUNC_OUT_03 As Integer = 586
    Public Const txt_Rfconf_FUNC_OUT_04 As Integer = 587
    Public Const txt_Rfconf_FUNC_OUT_05 As Integer = 588
    Public Const txt_Rfconf_FUNC_OUT_06 As Integer = 589
    ''' <summary>
    ''' FF does not follow that rule. 583 + 255 would be 838, but FF takes the next number, 590, so
    ''' code FF must be mapped to this constant by name rather than by adding an offset.
    ''' </summary>
    Public Const txt_Rfconf_FUNC_OUT_FF As Integer = 590

    Public Const txt_Rfconf_IO_ConfigFiles As Integer = 591
    Public Const txt_AllFiles As Integer = 592

    Public Const txt_Rfconf_Prot_Write As Integer = 593
    Public Const txt_Rfconf_Prot_Read As Integer = 594

    Public Const txt_BattSaveMode As Integer = 595

    Public Const txtIrPortAddress As Integer = 596
    Public Const txtNoGatewayFound As Integer = 597

    Public Const txtManagementSmallCaps As Integer = 598
    Public Const txtPROToverrideTZs As Integer = 599

    Public Const txtDate As Integer = 600
    Public Const txtIndex As Integer = 601
    Public Const txtReader As Integer = 602
    Public Const txtEventDescription As Integer = 603
    Public Const txtAdditionalInformation As Integer = 604

    Public Const txtPlaceTrdReader As Integer = 605
    Public Const txtNoTrdFound As Integer = 606

    Public Const txtTL_SNR As Integer = 607
    Public Const txtTLPort As Integer = 608
    Public Const txtNoServiceConfirmationCard As Integer = 609
    Public Const txtNoTLFound As Integer = 610
    Public Const txt_Guardian As Integer = 611
    Public Const txt_Guardian_online As Integer = 612
    Public Const txt_EVTXMODE As Integer = 613
    Public Const txt_EVTXMODE_Level As Integer = 614
    Public Const txt_ErrorComPort As Integer = 615
    ''' <summary>
    ''' txt_Error 616 is distinct from obgErrors 72 and txt_ErrorComPort 615.
    ''' </summary>
    Public Const txt_Error As Integer = 616
    Public Const txt_Other As Integer = 617
    Public Const txt_SingleClick As Integer = 618
    ''' <summary>
    ''' txt_WeeklyBatteryDepassivation 619 is followed by the hour 620, duration 621 and weekday 622
    ''' labels. txt_Weekday is a single label, not one of the day names at 150 to 156.
    ''' </summary>
    Public Const txt_WeeklyBatteryDepassivation As Integer = 619
    Public Const txt_HourOfExecution As Integer = 620
    Public Const txt_DurationInSeconds As Integer = 621
    Public Const txt_Weekday As Integer = 622
    Public Const txt_OfficeFunction As Integer = 623
    ''' <summary>
    ''' txt_OfficeTZ 624 is separate from txt_OpenTZ 530.
    ''' </summary>
    Public Const txt_OfficeTZ As Integer = 624
    Public Const txt_DialogRetry As Integer = 625
    Public Const txt_Exclamation As Integer = 626
    ''' <summary>
    ''' txt_UTCInfo1 627 and txt_UTCInfo2 628 are the last two identifiers. Since numbering starts
    ''' at 1 without gaps, the highest value, 628, is also the number of identifiers.
    ''' </summary>
    Public Const txt_UTCInfo1 As Integer = 627
    Public Const txt_UTCInfo2 As Integer = 628
End Module
