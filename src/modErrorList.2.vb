Option Strict Off
Option Explicit On
''' <summary>
''' Every code here is vbObjectError (-2147221504) plus an offset: -2147216504 = -2147221504 + 5000.
''' Each block starts at a multiple of 100 above that base, and values inside a block are
''' consecutive. Callers tell errors apart by these values, so a new code must take a free value and
''' never reuse one.
''' </summary>
Module modErrorList


	'           **************************************
	'           ** ERROR CONSTANTS                  **
	'           **************************************
    '-------( General Communication Errors )--------
    Public Const ERR_INVALID_PASSCODE As Integer = -2147216504
    ''' <summary>
    ''' General communication codes run from +5000 (ERR_INVALID_PASSCODE) to +5045
    ''' (ERR_BADPANEL_TYPE_7240_SPA2). The next block starts at +5200, so +5046 to +5199 are free
    ''' for new general codes.
    ''' </summary>
    Public Const ERR_CONNECTION_TERMINATED As Integer = -2147216503
    Public Const ERR_HEARTBEAT_STUCK As Integer = -2147216502
    Public Const ABORT_CONNECTION As Integer = -2147216501
    Public Const ERR_MODEMPREDIAL As Integer = -2147216500
    Public Const ERR_MODEMRESET As Integer = -2147216499
    Public Const ERR_NAK_RESPONSE As Integer = -2147216498
    Public Const ERR_ERRORINSYNC As Integer = -2147216497
    Public Const ERR_INVALID_RPSINDEX As Integer = -2147216496
    Public Const ERR_INVALID_EVENTLOG As Integer = -2147216495
    Public Const ERR_PORTPREP As Integer = -2147216494
    Public Const ERR_MODEM_COMMUNICATE As Integer = -2147216493
    Public Const ERR_ADDSTATUS As Integer = -2147216492
    Public Const ERR_NOCARRIER As Integer = -2147216491
    Public Const ERR_MODEM_INIT As Integer = -2147216490
    Public Const NOT_YET As Integer = -2147216489
    Public Const NO_LOCAL_CONNECTION As Integer = -2147216488
    Public Const ERR_DATALOCK_NOMATCH As Integer = -2147216487
    Public Const ERR_BADPANEL_TYPES As Integer = -2147216486
    Public Const HANGUP_CALLBACK As Integer = -2147216485
    Public Const ERR_CONNECTION_NOT_ESTABLISHED As Integer = -2147216484
    Public Const ERR_NOPHONE As Integer = -2147216483
    Public Const ERR_PANELNOTRESPONDING As Integer = -2147216482
    Public Const ERR_EVENTHANGUP As Integer = -2147216481
    Public Const ERR_INVALIDCHECKSUM As Integer = -2147216480
    Public Const ERR_NAKSEXCEEDED As Integer = -2147216479
    Public Const ERR_WAITFORCHAR As Integer = -2147216478
    Public Const ERR_BAD_TRANSACTION As Integer = -2147216477
    Public Const ERR_WAITSYNC As Integer = -2147216476
    Public Const ERR_BUSY_SIGNAL As Integer = -2147216475
    Public Const ERR_SOCKCOMMUNICATION As Integer = -2147216474
    Public Const ERR_TIMEOUT As Integer = -2147216473
    Public Const ERR_PORTINUSE As Integer = -2147216472
    Public Const ERR_INVALIDHOST As Integer = -2147216471
    Public Const ERR_INCOMINGRINGINGNG As Integer = -2147216470
    Public Const ERR_MODEM_BUSY As Integer = -2147216469
    Public Const ERR_INACTIVITY_TIMEOUT As Integer = -2147216468
    Public Const ERR_CHAR_TIMEOUT As Integer = -2147216467
    Public Const ERR_NOPANELACCT As Integer = -2147216466
    Public Const ERR_UNATTENDED As Integer = -2147216465
    Public Const ERR_ENHANCED_TIMEOUT As Integer = -2147216464
    Public Const ERR_INVALID_REMOTECODE As Integer = -2147216463
    Public Const ERR_INVALID_AGENCYCODE As Integer = -2147216462
    Public Const ERR_BUFFERSIZE_OVERFLOW As Integer = -2147216461
    Public Const ERR_BADPANEL_TYPE_7240_SPA As Integer = -2147216460
    Public Const ERR_BADPANEL_TYPE_7240_SPA2 As Integer = -2147216459

	' Viper error messages
    '-------( Exported Functions Errors )-------------
    Public Const ERR_PIFGETPARAM As Integer = -2147216304
    ''' <summary>
    ''' This block starts at +5200 with ERR_PIFGETPARAM and ends at +5206 with ERR_DISPLAYDIAG.
    ''' </summary>
    Public Const ERR_CUSTOMDISPLAY As Integer = -2147216303
    Public Const ERR_DATETIMEDISPLAY As Integer = -2147216302
    Public Const ERR_GETDIAGCURRENT As Integer = -2147216301
    Public Const ERR_UPDATEDIAG As Integer = -2147216300
    Public Const ERR_REFRESHDIAG As Integer = -2147216299
    Public Const ERR_DISPLAYDIAG As Integer = -2147216298

    '-------( Viper Exported Functions Errors )--------
    Public Const ERR_DEFINEPANELPNL As Integer = -2147216204
    ''' <summary>
    ''' From here on, each block lists the same 18 objects in the same order: panel, point, area,
    ''' output, SDI, NACRNAC, bus, relay, mux, partition, zone and doors, then the six Land Based
    ''' entries. An object therefore has the same offset in every block. Point is 1:
    ''' ERR_DEFINEPOINTPNL -2147216203 = -2147216204 + 1. Keep this order in every block when adding
    ''' an object.
    ''' </summary>
    Public Const ERR_DEFINEPOINTPNL As Integer = -2147216203
    Public Const ERR_DEFINEAREAPNL As Integer = -2147216202
    Public Const ERR_DEFINEOUTPUTPNL As Integer = -2147216201
    Public Const ERR_DEFINESDIPNL As Integer = -2147216200
    Public Const ERR_DEFINENACRNACPNL As Integer = -2147216199
    Public Const ERR_DEFINEBUSPNL As Integer = -2147216198
    Public Const ERR_DEFINERELAYPNL As Integer = -2147216197
    Public Const ERR_DEFINEMUXPNL As Integer = -2147216196
    Public Const ERR_DEFINEPARTITIONPNL As Integer = -2147216195
    Public Const ERR_DEFINEZONEPNL As Integer = -2147216194
    Public Const ERR_DEFINEDOORSPNL As Integer = -2147216193

    '-------( Land Based Exported Functions Errors )---
    Public Const ERR_DEFINEOPTIONSPNL As Integer = -2147216192
    ''' <summary>
    ''' The Land Based entries continue the Viper numbering instead of starting a new hundred.
    ''' Options is +5312, twelve above the start of the block, and keypad options ends the block at
    ''' +5317.
    ''' </summary>
    Public Const ERR_DEFINESYSTEMCONTROLPNL As Integer = -2147216191
    Public Const ERR_DEFINEMASTERZONEPNL As Integer = -2147216190
    Public Const ERR_DEFINEEXPANDEDPOINTSPNL As Integer = -2147216189
    Public Const ERR_DEFINEAREAOPTIONSPNL As Integer = -2147216188
    Public Const ERR_DEFINEKEYPADOPTIONSPNL As Integer = -2147216187

    '-------( Viper Exported Functions Errors )--------
    Public Const ERR_DISPLAYPANELSTATUS As Integer = -2147216104
    ''' <summary>
    ''' Status display codes occupy +5400 to +5417, with the same object offsets as the define
    ''' block.
    ''' </summary>
    Public Const ERR_DISPLAYPOINTSTATUS As Integer = -2147216103
    Public Const ERR_DISPLAYAREASTATUS As Integer = -2147216102
    Public Const ERR_DISPLAYOUTPUTSTATUS As Integer = -2147216101
    Public Const ERR_DISPLAYSDISTATUS As Integer = -2147216100
    Public Const ERR_DISPLAYNACRNACSTATUS As Integer = -2147216099
    Public Const ERR_DISPLAYBUSSTATUS As Integer = -2147216098
    Public Const ERR_DISPLAYRELAYSTATUS As Integer = -2147216097
    Public Const ERR_DISPLAYMUXSTATUS As Integer = -2147216096
    Public Const ERR_DISPLAYPARTITIONSTATUS As Integer = -2147216095
    Public Const ERR_DISPLAYZONESTATUS As Integer = -2147216094
    Public Const ERR_DISPLAYDOORSSTATUS As Integer = -2147216093

    '-------( Land Based Exported Functions Errors )---
    Public Const ERR_DISPLAYOPTIONSSTATUS As Integer = -2147216092
    Public Const ERR_DISPLAYSYSTEMCONTROLSTATUS As Integer = -2147216091
    Public Const ERR_DISPLAYMASTERZONESTATUS As Integer = -2147216090
    Public Const ERR_DISPLAYEXPANDEDPOINTSSTATUS As Integer = -2147216089
    Public Const ERR_DISPLAYAREAOPTIONSSTATUS As Integer = -2147216088
    Public Const ERR_DISPLAYKEYPADOPTIONSSTATUS As Integer = -2147216087

    '-------( Viper Exported Functions Errors )--------
    Public Const ERR_UPDATEDIAGPANEL As Integer = -2147216004
    ''' <summary>
    ''' Diagnostic update codes occupy +5500 to +5517, with the same object offsets.
    ''' </summary>
    Public Const ERR_UPDATEDIAGPOINT As Integer = -2147216003
    Public Const ERR_UPDATEDIAGAREA As Integer = -2147216002
    Public Const ERR_UPDATEDIAGOUTPUT As Integer = -2147216001
    Public Const ERR_UPDATEDIAGSDI As Integer = -2147216000
    Public Const ERR_UPDATEDIAGNACRNAC As Integer = -2147215999
    Public Const ERR_UPDATEDIAGBUS As Integer = -2147215998
    Public Const ERR_UPDATEDIAGRELAY As Integer = -2147215997
    Public Const ERR_UPDATEDIAGMUX As Integer = -2147215996
    Public Const ERR_UPDATEDIAGPARTITION As Integer = -2147215995
    Public Const ERR_UPDATEDIAGZONE As Integer = -2147215994
    Public Const ERR_UPDATEDIAGDOORS As Integer = -2147215993

    '-------( Land Based Exported Functions Errors )---
    Public Const ERR_UPDATEDIAGOPTIONS As Integer = -2147215992
    Public Const ERR_UPDATEDIAGSYSTEMCONTROL As Integer = -2147215991
    Public Const ERR_UPDATEDIAGMASTERZONE As Integer = -2147215990
    Public Const ERR_UPDATEDIAGEXPANDEDPOINTS As Integer = -2147215989
    Public Const ERR_UPDATEDIAGAREAOPTIONS As Integer = -2147215988
    Public Const ERR_UPDATEDIAGKEYPADOPTIONS As Integer = -2147215987

    '-------( Viper Exported Functions Errors )--------
    Public Const ERR_READPANELSTATUS As Integer = -2147215904
    ''' <summary>
    ''' Status read codes occupy +5600 to +5617, with the same object offsets.
    ''' </summary>
    Public Const ERR_READPOINTSTATUS As Integer = -2147215903
    Public Const ERR_READAREASTATUS As Integer = -2147215902
    Public Const ERR_READOUTPUTSTATUS As Integer = -2147215901
    Public Const ERR_READSDISTATUS As Integer = -2147215900
    Public Const ERR_READNACRNACSTATUS As Integer = -2147215899
    Public Const ERR_READBUSSTATUS As Integer = -2147215898
    Public Const ERR_READRELAYSTATUS As Integer = -2147215897
    Public Const ERR_READMUXSTATUS As Integer = -2147215896
    Public Const ERR_READPARTITIONSTATUS As Integer = -2147215895
    Public Const ERR_READZONESTATUS As Integer = -2147215894
    Public Const ERR_READDOORSSTATUS As Integer = -2147215893

    '-------( Land Based Exported Functions Errors )---
    Public Const ERR_READOPTIONSSTATUS As Integer = -2147215892
    Public Const ERR_READSYSTEMCONTROLSTATUS As Integer = -2147215891
    Public Const ERR_READMASTERZONESTATUS As Integer = -2147215890
    Public Const ERR_READEXPANDEDPOINTSSTATUS As Integer = -2147215889
    Public Const ERR_READAREAOPTIONSSTATUS As Integer = -2147215888
    Public Const ERR_READKEYPADOPTIONSSTATUS As Integer = -2147215887

    '-------( Viper Exported Functions Errors )--------
    Public Const ERR_SENDREQPANELSTATUS As Integer = -2147215804
    ''' <summary>
    ''' Status request codes occupy +5700 to +5717, with the same object offsets.
    ''' </summary>
    Public Const ERR_SENDREQPOINTSTATUS As Integer = -2147215803
    Public Const ERR_SENDREQAREASTATUS As Integer = -2147215802
    Public Const ERR_SENDREQOUTPUTSTATUS As Integer = -2147215801
    Public Const ERR_SENDREQSDISTATUS As Integer = -2147215800
    Public Const ERR_SENDREQNACRNACSTATUS As Integer = -2147215799
    Public Const ERR_SENDREQBUSSTATUS As Integer = -2147215798
    Public Const ERR_SENDREQRELAYSTATUS As Integer = -2147215797
    Public Const ERR_SENDREQMUXSTATUS As Integer = -2147215796
    Public Const ERR_SENDREQPARTITIONSTATUS As Integer = -2147215795
    Public Const ERR_SENDREQZONESTATUS As Integer = -2147215794
    Public Const ERR_SENDREQDOORSSTATUS As Integer = -2147215793

    '-------( Land Based Exported Functions Errors )---
    Public Const ERR_SENDREQOPTIONSSTATUS As Integer = -2147215792
    Public Const ERR_SENDREQSYSTEMCONTROLSTATUS As Integer = -2147215791
    Public Const ERR_SENDREQMASTERZONESTATUS As Integer = -2147215790
    Public Const ERR_SENDREQEXPANDEDPOINTSSTATUS As Integer = -2147215789
    Public Const ERR_SENDREQAREAOPTIONSSTATUS As Integer = -2147215788
    Public Const ERR_SENDREQKEYPADOPTIONSSTATUS As Integer = -2147215787

    '-------( Viper Exported Functions Errors )--------
    Public Const ERR_PANELSTATUSSEND As Integer = -2147215704
    ''' <summary>
    ''' Status send codes occupy +5800 to +5817, with the same object offsets.
    ''' </summary>
    Public Const ERR_POINTSTATUSSEND As Integer = -2147215703
    Public Const ERR_AREASTATUSSEND As Integer = -2147215702
    Public Const ERR_OUTPUTSTATUSSEND As Integer = -2147215701
    Public Const ERR_SDISTATUSSEND As Integer = -2147215700
    Public Const ERR_NACRNACSTATUSSEND As Integer = -2147215699
    Public Const ERR_BUSSTATUSSEND As Integer = -2147215698
    Public Const ERR_RELAYSTATUSSEND As Integer = -2147215697
    Public Const ERR_MUXSTATUSSEND As Integer = -2147215696
    Public Const ERR_PARTITIONSTATUSSEND As Integer = -2147215695
    Public Const ERR_ZONESTATUSSEND As Integer = -2147215694

    ''' <summary>
    ''' The blank line does not start a new group. Doors keeps offset 11 here, as in the other
    ''' blocks: -2147215693 = -2147215704 + 11.
    ''' </summary>
    Public Const ERR_DOORSSTATUSSEND As Integer = -2147215693

    '-------( Land Based Exported Functions Errors )---
    Public Const ERR_OPTIONSSTATUSSEND As Integer = -2147215692
    Public Const ERR_SYSTEMCONTROLSTATUSSEND As Integer = -2147215691
    Public Const ERR_MASTERZONESTATUSSEND As Integer = -2147215690
    Public Const ERR_EXPANDEDPOINTSSTATUSSEND As Integer = -2147215689
    Public Const ERR_AREAOPTIONSSTATUSSEND As Integer = -2147215688
    Public Const ERR_KEYPADOPTIONSSTATUSSEND As Integer = -2147215687

    '-------( Viper Send Commands Errors )-------------
    Public Const ERR_SENDUNBYPASSPTS As Integer = -2147215604
    ''' <summary>
    ''' Command codes start at +5900 and follow no per-object order. Each command simply takes the
    ''' next value.
    ''' </summary>
    Public Const ERR_SENDBYPASSPTS As Integer = -2147215603
    Public Const ERR_SENDENABLEPTS As Integer = -2147215602
    Public Const ERR_SENDDISABLEPTS As Integer = -2147215601
    Public Const ERR_SENDRESETSENSOR As Integer = -2147215600
    Public Const ERR_SENDSILENCEBELL As Integer = -2147215599
    Public Const ERR_SENDWATCHMODEON As Integer = -2147215598
    Public Const ERR_SENDARMSTATE As Integer = -2147215597
    Public Const ERR_SENDCHANGEPARTITIONS As Integer = -2147215596
    Public Const ERR_SENDCHANGEOUTPUT As Integer = -2147215595
    Public Const ERR_SENDCHANGEPOINTS As Integer = -2147215594
    Public Const ERR_SENDRESETRELAY As Integer = -2147215593
    Public Const ERR_SENDSETRELAY As Integer = -2147215592

    '-------( Land Based Send Commands Errors )--------
    Public Const ERR_SENDUNLOCKDOOR As Integer = -2147215591
    Public Const ERR_SENDLOCKDOOR As Integer = -2147215590
    Public Const ERR_SENDSECUREDOOR As Integer = -2147215589
    Public Const ERR_SENDUNSECUREDOOR As Integer = -2147215588
    Public Const ERR_SENDEXITAREA As Integer = -2147215587
    Public Const ERR_SENDPERMINSTANTARM As Integer = -2147215586
    Public Const ERR_SENDPERMDELAYEXIT As Integer = -2147215585
    Public Const ERR_SENDDISARMAREAS As Integer = -2147215584
    Public Const ERR_SENDBELLTEST As Integer = -2147215583

    '-------( Viper Send Commands Errors )-------------
    Public Const ERR_SENDDISPLAY As Integer = -2147215582
    ''' <summary>
    ''' Below, the headings switch between Viper and Land Based, but the values stay consecutive up
    ''' to ERR_SENDREQDOORTEXT at +5928. A new command code goes at +5929 or later, below +6000.
    ''' </summary>
    Public Const ERR_SDIDISPLAYTEXT As Integer = -2147215581

    '------( Land Based Send Commands Errors )---------
    Public Const ERR_SENDLATETOCLOSE As Integer = -2147215580
    '-------( Viper Send Commands Errors )-------------
    Public Const ERR_SENDREQPOINTTEXT As Integer = -2147215579
    '------( Land Based Send Commands Errors )---------
    Public Const ERR_SENDREQPOINTLOCATION As Integer = -2147215578
    '-------( Viper Send Commands Errors )-------------
    Public Const ERR_SENDREQDETAILEDSDISTATUS As Integer = -2147215577
    '------( Land Based Send Commands Errors )---------
    Public Const ERR_SENDREQDOORTEXT As Integer = -2147215576


End Module
