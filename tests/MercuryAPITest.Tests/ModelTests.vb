Imports System.IO
Imports System.Xml.Serialization
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.RFID.ThingMagic.C1G2
Imports Xunit

''' <summary>
''' The rules the data classes keep: observations, tag records, the mass-tag id generators, PLC
''' tags and error messages.
''' </summary>
Public Class ModelTests

    ''' <summary>
    ''' An EPC that TagObservation is expected to parse as a GRAI96. It is kept in upper case so it
    ''' can be compared with what EPCData returns.
    ''' </summary>
    Private Const Grai96Hex As String = "3334257BF40C0E400000162E"

    <Fact>
    Public Sub ObservationKeepsEpcAndTagInStep()
        ' The EPC is assigned in lower case. EPCData reads back upper case, and TagId is parsed
        ' from the same assignment.
        Dim obs As New TagObservation With {.EPCData = Grai96Hex.ToLower()}
        Assert.True(obs.IsValid)
        Assert.Equal(Grai96Hex, obs.EPCData)
        Assert.IsType(Of NorthernApex.RFID.EPCglobal.TDS.GRAI96)(obs.TagId)

        ' Text that is not valid is kept as given, but IsValid turns False and TagId goes back to
        ' Nothing.
        obs.EPCData = "not hex"
        Assert.False(obs.IsValid)
        Assert.Equal("not hex", obs.EPCData)
        Assert.Null(obs.TagId)
    End Sub

    <Fact>
    Public Sub ObservationTypeTextConvertsBothWays()
        Dim obs As New TagObservation()
        ' Every enum value must survive conversion to its string and back. Text that matches no
        ' value falls back to Unknown.
        For Each type As TagObservation.ObservationType In [Enum].GetValues(GetType(TagObservation.ObservationType))
            obs.SetObsType(TagObservation.ObservationTypeToString(type))
            Assert.Equal(type, obs.ObsType)
        Next
        obs.SetObsType("no such type")
        Assert.Equal(TagObservation.ObservationType.Unknown, obs.ObsType)
    End Sub

    <Fact>
    Public Sub ObservationSurvivesXml()
        Dim obs As New TagObservation(New DateTime(2026, 12, 15, 10, 30, 0), "E5D0123456780000DEADBEEF", "E2003412", "Station 1",
                                      TagObservation.ObservationType.TagVerified, 3)
        Dim serializer As New XmlSerializer(GetType(TagObservation))
        Dim text As New StringWriter()
        serializer.Serialize(text, obs)
        Dim back As TagObservation = CType(serializer.Deserialize(New StringReader(text.ToString())), TagObservation)

        ' ToString serves as a whole-object comparison. EVXTag and ObsType are also checked on
        ' their own after deserializing.
        Assert.Equal(obs.ToString(), back.ToString())
        Assert.NotNull(back.EVXTag)
        Assert.Equal(TagObservation.ObservationType.TagVerified, back.ObsType)

        ' Antenna is changed after serializing. Clone must carry the new value and still have an
        ' EVXTag.
        obs.Antenna = 2
        Dim copy As TagObservation = obs.Clone()
        Assert.NotNull(copy.EVXTag)
        Assert.Equal(2, copy.Antenna)
    End Sub

    <Fact>
    Public Sub TagRecordExpiresWithoutUpdate()
        Dim record As New TagRecord(New RFIDTag(New Byte() {1, 2}))
        Assert.False(record.IsExpired)
        ' A record last seen 2600 ms ago counts as expired. Update refreshes it so it is no longer
        ' expired.
        record.LastSeen = DateTime.Now.AddMilliseconds(-2600)
        Assert.True(record.IsExpired)
        record.Update(TagRecord.TagStatus.Verified)
        Assert.False(record.IsExpired)
    End Sub

    <Fact>
    Public Sub UpsertKeepsTheFirstRecord()
        ' Real TIDs from the example reader give the records their keys.
        Dim tags As List(Of RFIDTag) = TagsWithTids()
        Dim manager As New MassTagWriteManager(False)
        Dim first As New TagRecord(tags(0))
        ' The second upsert has the same TID. The manager keeps the first object and copies the
        ' new status onto it, so Count is 2 and first.Status becomes WriteSuccess.
        manager.UpsertTagRecord(first)
        Dim second As New TagRecord(tags(0))
        second.Status = TagRecord.TagStatus.WriteSuccess
        manager.UpsertTagRecord(second)
        manager.UpsertTagRecord(New TagRecord(tags(1)))

        Assert.Equal(2, manager.Count)
        Assert.Same(first, manager(tags(0).TID))
        Assert.Equal(TagRecord.TagStatus.WriteSuccess, first.Status)
    End Sub

    <Fact>
    Public Sub IdGeneratorsGiveTheNextValues()
        Dim shared_ As New MassTagWriteManager(False)
        Dim expected As UInt16() = {&HE20, &H2, 0, 0, 0, 1}
        ' With False the id never advances, so two calls return the same words.
        Assert.Equal(expected, shared_.GetNextTagId())
        Assert.Equal(expected, shared_.GetNextTagId())

        Dim unique As New MassTagWriteManager(True)
        ' With True the last word counts up from 1, one per call.
        Assert.Equal(expected, unique.GetNextTagId())
        Assert.Equal(New UInt16() {&HE20, &H2, 0, 0, 0, 2}, unique.GetNextTagId())
        Assert.Equal(New UInt16() {&H30, &H5E, &HD2, &H60, &H93, &HFD}, unique.GetNextEPCMem().Words)
        ' Consecutive GRAI96 values differ by exactly one in their serial number, and their hex
        ' always begins with "33".
        Dim serial As UInt64 = unique.GetNextGRAI96().SerialNumber
        Dim next_ As NorthernApex.RFID.EPCglobal.TDS.GRAI96 = unique.GetNextGRAI96()
        Assert.Equal(serial + 1UL, next_.SerialNumber)
        Assert.StartsWith("33", NorthernApex.RFID.EPCglobal.TDS.ToHex(next_))
    End Sub

    <Fact>
    Public Sub PlcTagReportsOnlyChanges()
        Dim flag As New PLCTag("Flag")
        ' SetTagValue returns True only when the stored value actually changes.
        Assert.True(flag.SetTagValue(True))
        Assert.False(flag.SetTagValue(True))
        Assert.True(flag.SetTagValue(False))

        Dim words As New PLCTag("Words")
        Assert.True(words.SetTagValue(New Integer() {1, 2, 3, 4, 5}))
        ' Arrays are compared by content. A new array with equal elements reports no change, and
        ' one differing in the last element does.
        Assert.False(words.SetTagValue(New Integer() {1, 2, 3, 4, 5}))
        Assert.True(words.SetTagValue(New Integer() {1, 2, 3, 4, 6}))
        Assert.Equal(6, CType(words.TagValue, Integer())(4))
    End Sub

    <Fact>
    Public Sub CoreMessageTellsErrorsApart()
        Dim message As New DBResponse()
        ' A new DBResponse holds E_NOT_SET, which does not count as an error.
        Assert.Equal(ErrorCode.E_NOT_SET, message.ErrCode)
        Assert.False(message.IsError)

        ' E_ERROR counts as an error but not as a Tx error. ClearError then sets Success.
        message.SetError(ErrorCode.E_ERROR, "failed")
        Assert.True(message.IsError)
        Assert.False(message.IsTxError)

        message.ClearError()
        Assert.Equal(ErrorCode.Success, message.ErrCode)
        Assert.False(message.IsError)
        Assert.False(message.IsTxError)
    End Sub

    ''' <summary>
    ''' Tags as a reader reports them after reading their TIDs.
    ''' </summary>
    Private Shared Function TagsWithTids() As List(Of RFIDTag)
        ' Connects straight to the example reader at 115200. It reads six TID words from antenna 1
        ' with a 500 timeout, then fetches the cache. count is filled by the read but never used.
        UseReader()
        Dim reader As MercuryComm = MercuryFactory.CreateModule
        reader.BaudRate = 115200
        reader.Connect("COM7")
        Dim count As Byte
        Dim tags As List(Of RFIDTag) = Nothing
        reader.ReadTagData(AntennaSelection.Antenna1, MemoryBank.TID, 0, 6, 500, count)
        reader.ReadTagCache(MetaDataFlags.ALL, tags)
        reader.Disconnect()
        Return tags
    End Function

End Class
