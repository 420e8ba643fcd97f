''' <summary>SlideController and the MariaDB procedures, through DataProvider.Instance() as the module reaches them.</summary>
Public Class DataTests
    ''' <summary>
    ''' xUnit makes a new instance for every test, so module M is reset before each test; the exact
    ''' lists asserted below need it to hold nothing else.
    ''' </summary>
    Private Const M As Integer = 9001
    Private ReadOnly c As New SlideController

    Public Sub New()
        Site.ResetModule(M)
    End Sub

    ''' <summary>
    ''' An unset StartDate or EndDate stays Nothing, which is Date.MinValue; the returned id is the
    ''' ItemId later passed to GetSlide.
    ''' </summary>
    Private Function Add(ByVal title As String, Optional ByVal locale As String = "all", Optional ByVal enabled As Boolean = True, Optional ByVal sortOrder As Integer = 0, Optional ByVal startDate As Date = Nothing, Optional ByVal endDate As Date = Nothing) As Integer
        Return c.AddSlide(New SlideInfo With {.ModuleId = M, .Title = title, .Locale = locale, .IsEnabled = enabled, .SortOrder = sortOrder, .StartDate = startDate, .EndDate = endDate, .Content = "", .Permissions = "", .Modules = "", .MediaPlayer = ""})
    End Function

    Private Function Titles(ByVal locale As String, ByVal localeStatus As Integer, ByVal rowCount As Integer, ByVal includeExpired As Boolean) As String
        ' Titles are joined in the order ListSlides returns them, so each assertion checks order
        ' as well as which slides pass.
        Return String.Join(",", c.ListSlides(M, locale, localeStatus, rowCount, False, includeExpired).Cast(Of SlideInfo).Select(Function(s) s.Title))
    End Function

    <Fact>
    Public Sub SlideIsAddedReadUpdatedAndDeletedByModuleAndItem()
        Dim id As Integer = Add("First")
        Dim s As SlideInfo = c.GetSlide(M, id)
        Assert.Equal("First", s.Title)
        Assert.Equal(Date.MinValue, s.StartDate)
        ' Reads go by module and item together: the right id under module M + 1 finds nothing.
        Assert.Null(c.GetSlide(M + 1, id))
        s.Title = "Changed" : s.Target = True : s.EndDate = New Date(2030, 1, 2, 3, 4, 0)
        c.UpdateSlide(s)
        s = c.GetSlide(M, id)
        Assert.Equal("Changed", s.Title)
        Assert.True(s.Target)
        Assert.Equal(New Date(2030, 1, 2, 3, 4, 0), s.EndDate)
        ' A delete with the right ItemId but another ModuleId must leave the slide in place.
        c.DeleteSlide(New SlideInfo With {.ModuleId = M + 1, .ItemId = id})
        Assert.NotNull(c.GetSlide(M, id))
        c.DeleteSlide(s)
        Assert.Null(c.GetSlide(M, id))
    End Sub

    <Fact>
    Public Sub ListSlidesKeepsLocaleEnabledAndDatedSlidesInSortOrder()
        Add("B", sortOrder:=2)
        Add("A", sortOrder:=1)
        Add("German", locale:="de-DE", sortOrder:=3)
        Add("Off", enabled:=False, sortOrder:=4)
        Add("Future", sortOrder:=5, startDate:=Date.Now.AddDays(1))
        Add("Past", sortOrder:=6, endDate:=Date.Now.AddDays(-1))
        Add("Now", sortOrder:=7, startDate:=Date.Now.AddDays(-1), endDate:=Date.Now.AddDays(1))
        ' For en-US with localeStatus 1, German is dropped for its de-DE locale, Off for being
        ' disabled, Future for starting tomorrow and Past for ending yesterday, leaving A, B and
        ' Now by SortOrder 1, 2 and 7, although B was added before A.
        Assert.Equal("A,B,Now", Titles("en-US", 1, 100, False))
        Assert.Equal("A,B,German,Now", Titles("de-DE", 1, 100, False))
        Assert.Equal("A,B,German,Off,Future,Past,Now", Titles("", 0, 100, True))
        Dim limited As ArrayList = c.ListSlides(M, "", 0, 2, False, True)
        Assert.Equal(2, limited.Count)
        ' rowCount 2 trims the list to two rows, yet RowCount on a row still reports 7, the number
        ' of matching slides.
        Assert.Equal(7, CType(limited(0), SlideInfo).RowCount)
        Assert.Equal(7, c.ListSlides(M, "", 0, 100, True, True).Count)
    End Sub

    <Fact>
    Public Sub SettingsAreAddedReadUpdatedListedAndDeleted()
        c.AddSettings(M, "<Settings><Template>CS-Borna</Template></Settings>")
        Assert.Equal("CS-Borna", c.GetSettings(M).Template)
        c.UpdateSettings(M, "<Settings><Template>Other</Template></Settings>")
        Dim s As SliderSettingsInfo = c.GetSettings(M)
        Assert.Equal("Other", s.Template)
        ' Template is read out of the stored XML, while Settings keeps the XML text itself.
        Assert.Contains("<Template>Other</Template>", s.Settings)
        Assert.Contains(c.ListSettings().Cast(Of SliderSettingsInfo), Function(x) x.ModuleId = M)
        c.DeleteSettings(M)
        Assert.Null(c.GetSettings(M))
    End Sub
End Class
