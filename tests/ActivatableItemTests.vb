''' <summary>
''' Checks two things about ActivationClient.ActivatableItem. First, a list written by WriteList and
''' read back by ReadList equals the original; the stream is rewound to position 0 before the read,
''' or ReadList would start at its end. Second, Equals returns true only when all four constructor
''' values match, and false for Nothing. The round-trip assertion compares the lists item by item
''' with that Equals, which is why the second test pins it down. The list is the one shared with
''' ActivationClientTests.
''' </summary>
Public Class ActivatableItemTests

    <Fact>
    Public Sub ListSurvivesWriteAndRead()
        Dim Items As List(Of ActivationClient.ActivatableItem) = ActivationClientTests.Items
        Dim Buffer As New MemoryStream
        ActivationClient.ActivatableItem.WriteList(Items, New BinaryWriter(Buffer))
        Buffer.Position = 0

        Assert.Equal(Items, ActivationClient.ActivatableItem.ReadList(New BinaryReader(Buffer)))
    End Sub

    <Fact>
    Public Sub EqualsComparesEveryValue()
        Dim Item As New ActivationClient.ActivatableItem("Framework", "Application framework", False, 1)
        Assert.True(Item.Equals(New ActivationClient.ActivatableItem("Framework", "Application framework", False, 1)))
        Assert.False(Item.Equals(New ActivationClient.ActivatableItem("Other", "Application framework", False, 1)))
        Assert.False(Item.Equals(New ActivationClient.ActivatableItem("Framework", "Other", False, 1)))
        Assert.False(Item.Equals(New ActivationClient.ActivatableItem("Framework", "Application framework", True, 1)))
        Assert.False(Item.Equals(New ActivationClient.ActivatableItem("Framework", "Application framework", False, 2)))
        Assert.False(Item.Equals(CType(Nothing, ActivationClient.ActivatableItem)))
    End Sub
End Class
