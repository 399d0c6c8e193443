''' <summary>
''' Plain holder for device settings: firmware version, number of inputs, units, dimensions and
''' angle. Setters store values as given, with no range checks.
''' </summary>
Public Class CVGBase

#Region "Properties"

    ''' <summary>
    ''' Stays 0 until set, since Integer fields start at zero. FirmwareMajor and FirmwareMinor are
    ''' stored separately, and nothing here joins them into one version value.
    ''' </summary>
    Private m_iFirmwareMajor As Integer
    Public Property FirmwareMajor() As Integer
        Get
            Return m_iFirmwareMajor
        End Get
        Set(ByVal value As Integer)
            m_iFirmwareMajor = value
        End Set
    End Property

    Private m_iFirmwareMinor As Integer
    Public Property FirmwareMinor() As Integer
        Get
            Return m_iFirmwareMinor
        End Get
        Set(ByVal value As Integer)
            m_iFirmwareMinor = value
        End Set
    End Property

    ''' <summary>
    ''' Members start at 1, so CalcUnits reads as 0, which matches no member, until it is set.
    ''' </summary>
    Public Enum VGUnits
        ''' <summary>
        ''' The setter of CalcUnits makes no check, so any integer cast to VGUnits, such as 7, is
        ''' stored and read back unchanged.
        ''' </summary>
        TimeMS = 1
        FPS = 2
        MPS = 3
    End Enum

#End Region

#Region "Member Variables"

    ''' <summary>
    ''' Every field starts at zero and changes only through its own setter, so each getter returns
    ''' the last value set, or zero.
    ''' </summary>
    Private m_iNumInputs As Integer
    ''' <summary>
    ''' Decimal keeps base-10 values exactly, so a setting of 0.1 reads back as 0.1 rather than a
    ''' rounded binary value.
    ''' </summary>
    Private m_fD As Decimal
    Private m_iCalcUnits As VGUnits
    Private m_fRD As Decimal
    Private m_fLIN As Decimal
    Private m_fHEntry As Decimal
    Private m_fHTot As Decimal
    Private m_fAngle As Decimal

#End Region

#Region "Calculated Properties"

    ''' <summary>
    ''' A zero or negative count is stored as given, so code reading NumInputs cannot assume there
    ''' is at least one input.
    ''' </summary>
    Public Property NumInputs() As Integer
        Get
            Return m_iNumInputs
        End Get
        Set(ByVal value As Integer)
            m_iNumInputs = value
        End Set
    End Property

    Public Property D() As Decimal
        Get
            Return m_fD
        End Get
        Set(ByVal value As Decimal)
            m_fD = value
        End Set
    End Property

    Public Property CalcUnits() As VGUnits
        Get
            Return m_iCalcUnits
        End Get
        Set(ByVal value As VGUnits)
            m_iCalcUnits = value
        End Set
    End Property

    Public Property RD() As Decimal
        Get
            Return m_fRD
        End Get
        Set(ByVal value As Decimal)
            m_fRD = value
        End Set
    End Property

    Public Property LIN() As Decimal
        Get
            Return m_fLIN
        End Get
        Set(ByVal value As Decimal)
            m_fLIN = value
        End Set
    End Property

    Public Property hEntry() As Decimal
        Get
            Return m_fHEntry
        End Get
        Set(ByVal value As Decimal)
            m_fHEntry = value
        End Set
    End Property

    ''' <summary>
    ''' hTotal and hEntry are set separately and nothing ties one to the other, so the object does
    ''' not keep any ordering between them.
    ''' </summary>
    Public Property hTotal() As Decimal
        Get
            Return m_fHTot
        End Get
        Set(ByVal value As Decimal)
            m_fHTot = value
        End Set
    End Property

    ''' <summary>
    ''' Stored with no wrapping or unit conversion, so 370 reads back as 370.
    ''' </summary>
    Public Property Angle() As Decimal
        Get
            Return m_fAngle
        End Get
        Set(ByVal value As Decimal)
            m_fAngle = value
        End Set
    End Property

#End Region
End Class
