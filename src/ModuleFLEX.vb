''' <summary>
''' Holds text command keywords plus shared configuration records: one CFGFLEXMOD in MODULATORE and
''' an array of CFGENCODER in ENCODER. It contains data only, visible to every part of the program.
''' </summary>
Module ModuleFLEX
    Public C_SAVE As String = "save"
    Public C_CLEAR As String = "clear"
    Public C_REBOOT As String = "reboot"
    Public C_GETFWVERSION As String = "getfwversion"
    Public C_SYSTEMINFO As String = "systeminfo"
    ''' <summary>
    ''' Keywords ending in a space keep it, so a value concatenated after them comes out separated:
    ''' C_FREQ &amp; "474" gives "freq 474". Keywords without a trailing space give no separation.
    ''' </summary>
    Public C_FREQ As String = "freq "
    Public C_SPECT As String = "spect "
    Public C_CONST As String = "const "
    Public C_CARR As String = "carr "
    Public C_FEC As String = "fec "
    Public C_GUARD As String = "guard "
    Public C_CHBW As String = "chbw "
    Public C_POWER As String = "power "
    Public C_ENCPRESENCE As String = "encpresence "
    Public C_ENCBITRATE As String = "encbitrate "
    Public C_ENCRESOLUTION As String = "encresolution "
    Public C_ENCVIDEOSTANDARD As String = "encvideostandard "
    Public C_ENCAUDIOPARMS As String = "encaudioparms "
    Public C_ONID As String = "onid"
    Public C_TSID As String = "tsid"
    Public C_PDSD As String = "privspec"
    Public C_NITPARMS As String = "nitparms"
    Public C_SERVICEPARMS As String = "serviceparms"
    Public C_ENCDISABLEDMASK As String = "encdisabledmask "
    Public C_LCNMODE As String = "LCNMode "

    Public Structure CFGFLEXMOD
        Public Modulazione As Byte
        Public CH As Byte
        Public Costellaz As Byte
        Public Carrier As Byte
        Public fec As Byte
        Public Tg As Byte
        Public BW As Byte
        Public Power As Byte
        Public Password As UInt16
        Public gPassword As UInt16
        Public Canalizz As Byte
        Public EncResolution As Byte
        Public EncBitrate As Byte
        Public Nserie As UInt16
        Public RelHW As Byte
        Public RelFW As Byte
        Public RelFPGA As String
        Public TSID As UInt16
        Public ONID As UInt16
        Public NID As UInt16
        Public Name As String
        Public PDSD As UInt16
    End Structure
    ''' <summary>
    ''' CFGFLEXMOD is a Structure, so assigning MODULATORE to a variable copies it. Changes to the
    ''' copy reach this shared value only if the copy is assigned back.
    ''' </summary>
    Public MODULATORE As CFGFLEXMOD
    Public Structure CFGENCODER
        Public Presence As Byte
        Public LCN As UInt16
        Public Vstd As Byte
        Public Vaspect As Byte
        Public Abitrate As Byte
        Public Astd As Byte
        Public Source As Byte
        Public SID As UInt16
        Public Name As String
    End Structure
    ''' <summary>
    ''' The bound is inclusive, so ENCODER(4) holds five records, indices 0 to 4.
    ''' </summary>
    Public ENCODER(4) As CFGENCODER
End Module
