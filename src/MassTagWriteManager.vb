' Keeps a sorted table of tag records keyed by tag TID and hands out the next value to write to a
' tag. In unique mode the constructor seeds a 96-bit EPC that GetNextEPCMem and GetNextGRAI96
' advance on each call, and GetNextTagId bumps its serial counter. In non-unique mode no EPC is
' seeded, so only GetNextTagId is usable and it returns the same ID every time. Callers report tag
' outcomes through UpsertTagRecord.
Imports NorthernApex
Imports NorthernApex.Utility
Imports NorthernApex.RFID.ThingMagic.C1G2
Imports NorthernApex.RFID.EPCglobal
Imports NorthernApex.RFID.EPCglobal.TDS

Public Class MassTagWriteManager
    Inherits SortedDictionary(Of String, TagRecord)
    ''' <summary>
    ''' Current EPC, replaced by each GetNext call. It is set only by the unique-mode constructor.
    ''' </summary>
    Private epcMem As EPCMemory
    Private nextSerialNumber As UInt64 = 1
    Private bUnique As Boolean = False


    Public Sub New(ByVal Unique As Boolean)
        bUnique = Unique
        If bUnique Then
            epcMem = New EPCMemory(96, New UInt16() {&H30, &H5E, &HD2, &H60, &H93, &HFC})
        Else
            nextSerialNumber = 1
        End If

    End Sub

    ''' <summary>
    ''' A TID already present keeps its first record and only takes the new status and a fresh
    ''' LastSeen. Any other fields of the passed record are dropped. Exceptions are logged as
    ''' warnings, not raised.
    ''' </summary>
    Public Sub UpsertTagRecord(ByVal TagRec As TagRecord)
        Try
            If Me.ContainsKey(TagRec.TagTID) Then
                Me.Item(TagRec.TagTID).Update(TagRec.Status)
            Else
                Me.Add(TagRec.TagTID, TagRec)
            End If
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Warning, "TagRecOBJ.ToString() generated Exception {0}", ex.Message)
        End Try
    End Sub

    Private Function getNextSerialNumber48() As UInt64
        Dim MSPortion As UInt32 = 0
        Dim LSPortion As UInt32 = 1

        Return (CType(MSPortion, UInt64) << 32) + LSPortion
    End Function

    Private Function GetRandomEPCValue() As EPCMemory
        Dim ValWords(14) As UInt16
        Dim r As Random = New Random()
        For ctr As Integer = 0 To 14
            Dim Val As UInt16 = CType(r.Next(UInt16.MinValue, UInt16.MaxValue), UInt16)
            Val += (CType(r.Next(UInt16.MinValue, UInt16.MaxValue), UInt16) << 1)
            ValWords(ctr) = Val
        Next
        GetRandomEPCValue = New EPCMemory(240, New UInt16() {&HFF0, &HDC0, 3, 1, 9, 1, &H5EB, &H785, _
            0, 0, 0, 0, 0, 0, 0})
    End Function

    ''' <summary>
    ''' Each half comes from Random.Next with an Int32.MaxValue upper bound, so both halves stay
    ''' below 2^31. For example, halves 5 and 7 combine to (5 &lt;&lt; 32) + 7.
    ''' </summary>
    Private Function GetRandomSerialNumber() As UInt64
        Dim r As Random = New Random()
        Dim MSPortion As UInt32 = CType(r.Next(UInt32.MinValue, Integer.MaxValue), UInt32)
        Dim LSPortion As UInt32 = CType(r.Next(UInt32.MinValue, Integer.MaxValue), UInt32)

        Return (CType(MSPortion, UInt64) << 32) + LSPortion
    End Function

    ''' <summary>
    ''' Adds one to the EPC's byte image, carrying through its lowest four bytes. For example,
    ''' trailing bytes 12 FF become 13 00. It then rebuilds a same-length EPC from the first six
    ''' 16-bit words, which is 96 bits.
    ''' </summary>
    Public Function GetNextEPCMem() As EPCMemory
        Dim BArr As Byte() = epcMem.ToBytes

        Dim LSByteIDX As Integer = BArr.Length - 1


        If BArr(LSByteIDX) = Byte.MaxValue Then
            BArr(LSByteIDX) = Byte.MinValue
            If BArr(LSByteIDX - 1) = Byte.MaxValue Then
                BArr(LSByteIDX - 1) = Byte.MinValue
                If BArr(LSByteIDX - 2) = Byte.MaxValue Then
                    BArr(LSByteIDX - 2) = Byte.MinValue
                    BArr(LSByteIDX - 3) += 1
                Else
                    BArr(LSByteIDX - 2) += 1
                End If
            Else
                BArr(LSByteIDX - 1) += 1
            End If
        Else
            BArr(LSByteIDX) += 1
        End If

        Dim br As ByteReader = New ByteReader(BArr)

        epcMem = New EPCMemory(epcMem.Length, br.ReadUInt16Array(6))

        GetNextEPCMem = epcMem
    End Function

    ''' <summary>
    ''' Reads the current EPC as GRAI-96 and stores a copy whose serial number is one higher. All
    ''' other fields are kept, so repeated calls give consecutive serials.
    ''' </summary>
    Public Function GetNextGRAI96() As GRAI96
        Dim g96 As GRAI96 = CType(epcMem, GRAI96)

        epcMem = GRAI96.FromFields(g96.Filter, g96.Partition, g96.CompanyPrefix, _
                                                             g96.IndividualAssetReference, CType(g96.SerialNumber + 1, UInt64))

        Return CType(epcMem, GRAI96)
    End Function


    Public Function GetNextTagId() As UInt16()
        ' Writes a 4-byte prefix and an 8-byte serial, 12 bytes in all, which are then read back
        ' as six 16-bit words.
        Dim bw As ByteWriter = New ByteWriter()
        bw.WriteUInt32(&HE200002)
        bw.WriteUInt64(nextSerialNumber)
        ' In non-unique mode the counter stays at 1, so every call returns the same ID.
        If bUnique Then
            nextSerialNumber = nextSerialNumber + 1
        End If

        Dim br As ByteReader = New ByteReader(bw.ToArray)

        GetNextTagId = br.ReadUInt16Array(6)
    End Function
End Class
