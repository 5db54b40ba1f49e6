''' <summary>
''' Relay device that stores its state, mode and card type in typed enum fields while exposing them
''' through the base Byte and IO_STATE properties.
''' </summary>
Public Class clsRelay
    Inherits clsDevice
    ''' <summary>
    ''' Starts at 0, which is IO_Off.
    ''' </summary>
    Private m_enumRelayStatus As IO_STATE = 0&

    Private m_enumRelayMode As RELAY_MODE
    Private m_enumCardType As CARD_TYPE


    Public Sub New(DeviceID As Integer)
        MyBase.New(DeviceID)

    End Sub

    Friend Overrides Property IOState As IO_STATE
        Get
            Return m_enumRelayStatus

        End Get
        Set(value As IO_STATE)
            m_enumRelayStatus = value
        End Set
    End Property
    Friend Overrides Property IOMode As Byte
        Get
            Return m_enumRelayMode
        End Get
        Set(value As Byte)
            ' The value is stored as given, so a byte that matches no RELAY_MODE member is kept
            ' unchanged.
            m_enumRelayMode = value

        End Set
    End Property

    Friend Overrides Property CardType As Byte
        Get
            Return m_enumCardType

        End Get
        Set(value As Byte)
            m_enumCardType = value

        End Set
    End Property


End Class
