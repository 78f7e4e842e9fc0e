' Stands in for the FTDI part of the maker's vendor library (NorthernApex.FTDI): device
' enumeration and USB connection settings. The devices it lists are the simulated readers of
' the READER_STANDIN file (see ReaderStandIn.vb and stubs/reader-standin.txt); nothing here
' talks to real hardware.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports NorthernApex.StandIn

Namespace NorthernApex.FTDI

    ''' <summary>FTDI device enumeration (a Module, so callers may use FTDI.X or import it).</summary>
    Public Module FTDI

        Public Enum StatusCode
            Success = 0
            ''' <summary>The device list could not be built (the READER_STANDIN file did not load).</summary>
            OTHER_ERROR
        End Enum

        Public Structure DeviceInfo
            Public ID As UInt32
            Public SerialNumber As String
            Public Flags As UInt32
            Public Type As UInt32
            Public LocId As UInt32
            Public Description As String

            Public Overrides Function ToString() As String
                Return String.Format("{0} (ID {1:X8}) {2}", SerialNumber, ID, Description)
            End Function
        End Structure

        Public Enum DeviceIDs As UInteger
            DeviceID_FT2232C = &H4036010UI
        End Enum

        Public Enum Data_Bits
            FTDI_DATA_BITS_7 = 7
            FTDI_DATA_BITS_8 = 8
        End Enum

        Public Enum Parity
            FTDI_PARITY_NONE = 0
            FTDI_PARITY_ODD = 1
            FTDI_PARITY_EVEN = 2
            FTDI_PARITY_MARK = 3
            FTDI_PARITY_SPACE = 4
        End Enum

        Public Enum Stop_Bits
            FTDI_STOP_BITS_1 = 1
            FTDI_STOP_BITS_2 = 2
        End Enum

        ''' <summary>Counts the attached FTDI devices. False (OTHER_ERROR, n = 0) when the reader file did not load.</summary>
        Public Function GetNumberOfDevices(ByRef n As UInt32, ByRef st As StatusCode) As Boolean
            Dim l As List(Of DeviceInfo) = Nothing
            Dim ok As Boolean = GetDeviceList(l, st)
            n = CUInt(l.Count)
            Return ok
        End Function

        ''' <summary>Lists the attached FTDI devices in a new list (empty when nothing is attached).</summary>
        Public Function GetDeviceList(ByRef l As List(Of DeviceInfo), ByRef st As StatusCode) As Boolean
            l = New List(Of DeviceInfo)()
            Dim field As StandInField = StandInField.Current()
            If field Is Nothing Then
                st = StatusCode.Success
                Return True
            End If
            If field.LoadError IsNot Nothing Then
                st = StatusCode.OTHER_ERROR
                Return False
            End If
            For Each r As StandInReader In field.FtdiReaders()
                Dim d As New DeviceInfo()
                d.ID = r.DeviceId
                d.SerialNumber = r.Serial
                d.Flags = r.Flags
                d.Type = r.DeviceType
                d.LocId = r.LocId
                d.Description = r.Description
                l.Add(d)
            Next
            st = StatusCode.Success
            Return True
        End Function

    End Module

    ''' <summary>Line settings for a link to an FTDI device, identified by its serial number.</summary>
    Public Class FTDIConnection

        Private ReadOnly mSerialNumber As String
        Private ReadOnly mBaudRate As Integer
        Private ReadOnly mDataBits As FTDI.Data_Bits
        Private ReadOnly mParity As FTDI.Parity
        Private ReadOnly mStopBits As FTDI.Stop_Bits

        Protected Sub New(serialNumber As String, baudRate As Integer, dataBits As FTDI.Data_Bits, parity As FTDI.Parity, stopBits As FTDI.Stop_Bits)
            mSerialNumber = serialNumber
            mBaudRate = baudRate
            mDataBits = dataBits
            mParity = parity
            mStopBits = stopBits
        End Sub

        Public ReadOnly Property SerialNumber As String
            Get
                Return mSerialNumber
            End Get
        End Property

        Public ReadOnly Property BaudRate As Integer
            Get
                Return mBaudRate
            End Get
        End Property

        Public ReadOnly Property DataBits As FTDI.Data_Bits
            Get
                Return mDataBits
            End Get
        End Property

        Public ReadOnly Property Parity As FTDI.Parity
            Get
                Return mParity
            End Get
        End Property

        Public ReadOnly Property StopBits As FTDI.Stop_Bits
            Get
                Return mStopBits
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Format("{0} at {1} baud, {2}/{3}/{4}", mSerialNumber, mBaudRate, mDataBits, mParity, mStopBits)
        End Function

    End Class

    ''' <summary>A USB link to an FTDI device.</summary>
    Public Class FTDIUSBConnection
        Inherits FTDIConnection

        Public Sub New(serialNumber As String, baudRate As Integer, dataBits As FTDI.Data_Bits, parity As FTDI.Parity, stopBits As FTDI.Stop_Bits)
            MyBase.New(serialNumber, baudRate, dataBits, parity, stopBits)
        End Sub

    End Class

End Namespace
