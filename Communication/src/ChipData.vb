' Holds one device record from the account XML as values that callers can only read. SetChipData,
' which is Friend so only code in the same assembly such as cInternetConnection.Item can call it,
' is the only place that sets the fields. Until it runs, every string property is Nothing, the
' flags are False and TZOffset is 0.
Imports System.Xml

Public Class ChipData

#Region "Data Member"
    Private m_strSN As String
    Private m_strHSTN As String
    Private m_blnONLINE As Boolean
    Private m_strWWW As String
    Private m_strLATI As String
    Private m_strLTCP1 As String
    Private m_strLTCP2 As String
    Private m_strSNET As String
    Private m_strConDisTime As String
    Private m_blnSNETConnected As Boolean
    Private m_blnLATIConnected As Boolean
    Private m_lngTZOffset As Integer
    Private m_IP As String
#End Region

#Region "Properties"
    Public ReadOnly Property SerialNumber() As String
        Get
            Return m_strSN
        End Get
    End Property

    Public ReadOnly Property ONLINE() As Boolean
        Get
            Return m_blnONLINE
        End Get
    End Property

    Public ReadOnly Property HostName() As String
        Get
            Return m_strHSTN
        End Get
    End Property

    Public ReadOnly Property WebAddress() As String
        Get
            Return m_strWWW
        End Get
    End Property

    Public ReadOnly Property LATIAddress() As String
        Get
            Return m_strLATI
        End Get
    End Property

    Public ReadOnly Property LTCP1Address() As String
        Get
            Return m_strLTCP1
        End Get
    End Property

    Public ReadOnly Property LTCP2Address() As String
        Get
            Return m_strLTCP2
        End Get
    End Property

    Public ReadOnly Property SNETAddress() As String
        Get
            Return m_strSNET
        End Get
    End Property

    Public ReadOnly Property ConDisTime() As String
        Get
            Return m_strConDisTime
        End Get
    End Property

    Public ReadOnly Property SNETConnected() As Boolean
        Get
            Return m_blnSNETConnected
        End Get
    End Property

    Public ReadOnly Property LATIConnected() As Boolean
        Get
            Return m_blnLATIConnected
        End Get
    End Property

    Public ReadOnly Property TZOffset() As Integer
        Get
            Return m_lngTZOffset
        End Get
    End Property

    Public ReadOnly Property IP() As String
        Get
            Return m_IP
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Copies attributes by position, not by name, so the element must list its thirteen attributes
    ''' in exactly this order; a renamed attribute still works, but a reordered one lands in the
    ''' wrong property. With fewer than thirteen attributes, Item returns Nothing and the InnerText
    ''' access throws NullReferenceException, which cInternetConnection.Item catches.
    ''' </summary>
    Friend Sub SetChipData(ByVal objAttr As XmlAttributeCollection)
        m_strSN = objAttr.Item(0).InnerText
        m_strHSTN = objAttr.Item(1).InnerText
        ' CBool accepts "True" or "False" in any case and also numeric text, where "0" is False
        ' and any other number is True; other text throws InvalidCastException, and so does
        ' non-numeric text for CInt below.
        m_blnONLINE = CBool(objAttr.Item(2).InnerText)
        m_strWWW = objAttr.Item(3).InnerText
        m_strLATI = objAttr.Item(4).InnerText
        m_strLTCP1 = objAttr.Item(5).InnerText
        m_strLTCP2 = objAttr.Item(6).InnerText
        m_strSNET = objAttr.Item(7).InnerText
        m_strConDisTime = objAttr.Item(8).InnerText
        m_blnSNETConnected = CBool(objAttr.Item(9).InnerText)
        m_blnLATIConnected = CBool(objAttr.Item(10).InnerText)
        m_lngTZOffset = CInt(objAttr.Item(11).InnerText)
        m_IP = objAttr.Item(12).InnerText
    End Sub
#End Region

End Class
