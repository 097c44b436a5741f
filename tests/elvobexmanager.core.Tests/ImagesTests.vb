Public Class ImagesTests
    <Fact>
    Public Sub EveryImageLoads()
        languages.Initialize()
        Using closer As New DialogCloser
            Images.InitImages()
            Assert.False(closer.HadToClose)
        End Using
        For Each field In GetType(Images).GetFields()
            ' The drag cursors come from files that are not shipped, so they keep their default;
            ' IconFolder is set and used nowhere.
            If field.FieldType Is GetType(Cursor) OrElse field.Name = "IconFolder" Then Continue For
            Dim value = field.GetValue(Nothing)
            Assert.True(value IsNot Nothing AndAlso (Not TypeOf value Is IconStruct OrElse CType(value, IconStruct).HasIcon), field.Name)
        Next
        Dim categories As New BuiltinCategoriesClass
        Assert.Equal(19, categories.OrderedList.Count)
        Assert.All(categories.OrderedList, Sub(c) Assert.True(c.Icon.HasIcon))
    End Sub
End Class
