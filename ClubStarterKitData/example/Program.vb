''' <summary>
''' A short example of the library, used the way the club web site uses it: locations saved through
''' the controller and through the record's shared Insert, listed back by FetchAll, and the stored
''' procedure NextPrevLocation run through SPs for the neighbours of the second location.
''' </summary>
Module Program
    Sub Main()
        Dim controller As New LocationsController()
        controller.Insert("Field", "Grass pitch", Nothing, 0, "North gate", "1 Park Road")
        Locations.Insert("Hall", "Indoor court", Nothing, 0, Nothing, "2 School Lane")
        Locations.Insert("Gym", Nothing, Nothing, 0, Nothing, "3 High Street")

        Dim saved As LocationsCollection = controller.FetchAll()
        Console.WriteLine("Locations:")
        For Each location As Locations In saved
            Console.WriteLine("  {0}  {1}, {2}", location.Id, location.Title, location.Address)
        Next

        Dim neighbours As StoredProcedure = SPs.NextPrevLocation(saved(1).Id, Nothing, Nothing)
        neighbours.Execute()
        Console.WriteLine("NextPrevLocation({0}): previous {1}, next {2}", saved(1).Id, neighbours.OutputValues(0), neighbours.OutputValues(1))
    End Sub
End Module
