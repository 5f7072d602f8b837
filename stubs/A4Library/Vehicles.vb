' Part of the catalogue replacement (see README): vehicle lookups, answered from the "vehicles"
' section of the catalogue data (makes, models, motors, cars, Eurotax model types).
Imports net.belrelix.functions

Namespace A4Library
    Partial Public Class A4TecdocService2

        Friend Shared Function VehicleRows(kind As String) As IEnumerable(Of XElement)
            Return Catalogue.Rows("vehicles").Where(Function(r) r.Name = kind)
        End Function

        ''' <summary>The cars of that linking target type sold in that country (no country: in any).</summary>
        Friend Shared Function Cars(type As String, country As String) As IEnumerable(Of XElement)
            Return VehicleRows("car").Where(Function(c) String.Equals(c.@type, type, StringComparison.OrdinalIgnoreCase) AndAlso
                (String.IsNullOrEmpty(country) OrElse c.@countries.Split(" "c).Contains(country, StringComparer.OrdinalIgnoreCase)))
        End Function

        Private Shared Function ModelOf(car As XElement) As XElement
            Return VehicleRows("model").First(Function(m) m.@id = car.@modId)
        End Function

        Private Shared Function MakeOf(car As XElement) As Long
            Return CLng(ModelOf(car).@manuId)
        End Function

        Private Shared Function MakeName(model As XElement) As String
            Return VehicleRows("make").First(Function(k) k.@id = model.@manuId).@name
        End Function

        Public Function GetManufacturers(p As ParamVehicleManufacturers3) As Dictionary(Of Long, String)
            Dim makes = Cars(p.LinkingTargetType, p.CountriesCarSelection).Select(AddressOf MakeOf).ToList()
            Return VehicleRows("make").Where(Function(m) makes.Contains(CLng(m.@id))).ToDictionary(Function(m) CLng(m.@id), Function(m) m.@name)
        End Function

        Public Function GetVehicleModels3(p As ParamVehicleModels3) As List(Of A4VehicleModels)
            Dim models = Cars(p.LinkingTargetType, p.CountriesCarSelection).Select(Function(c) c.@modId).ToList()
            Return (From m In VehicleRows("model") Where CLng(m.@manuId) = p.ManuId AndAlso models.Contains(m.@id)
                    Select New A4VehicleModels With {.ModelId = CLng(m.@id), .ModelName = m.@name,
                        .YearOfConstrFrom = CInt(m.@from), .YearOfConstrTo = CInt(m.@to)}).ToList()
        End Function

        Public Function GetVehicleIdsByCriteria(p As ParamVehicleIdsByCarTypeManuIdModelIdCriteria3) As List(Of A4VehicleIdsByCarTypeManuIdModelIdCriteria3)
            Return (From c In Cars(p.LinkedTargetType, Nothing) Where CLng(c.@modId) = p.modId AndAlso MakeOf(c) = p.manuId
                    Select New A4VehicleIdsByCarTypeManuIdModelIdCriteria3 With {.carId = CLng(c.@id)}).ToList()
        End Function

        ''' <summary>The vehicles of at most 25 car ids, in the order asked; motor codes and details only when asked for.</summary>
        Public Function GetVehicleByIds3(p As ParamVehicleByIds2) As List(Of A4VehiclesByIds)
            Dim ids = If(p.CarIds, New Integer?() {})
            If ids.Length > 25 Then Throw New ArgumentException("At most 25 car ids per call.")
            Dim found As New List(Of A4VehiclesByIds)
            For Each id In ids
                Dim c = VehicleRows("car").FirstOrDefault(Function(r) id.HasValue AndAlso CLng(r.@id) = id.Value)
                If c Is Nothing Then Continue For
                Dim v As New A4VehiclesByIds With {.CarId = id.Value}
                If p.VehicleDetails2 Then
                    Dim m = ModelOf(c)
                    v.ManuId = CLng(m.@manuId) : v.ModId = CLng(m.@id) : v.ModelName = m.@name : v.TypeName = c.@name
                    v.ManuName = MakeName(m)
                    v.PowerKW = CInt(c.@kw) : v.PowerHP = CInt(c.@hp)
                    v.YearOfConstrFrom = CInt(c.@from) : v.YearOfConstrTo = CInt(c.@to)
                End If
                If p.MotorCodes Then
                    Dim motors = c.@motors.Split(" "c)
                    v.MotorCodes = VehicleRows("motor").Where(Function(r) motors.Contains(r.@id)).Select(Function(r) r.@code).ToArray()
                End If
                found.Add(v)
            Next
            Return found
        End Function

        ''' <summary>The motors of that make's cars whose code is the term (SearchExact) or contains it, in any case.</summary>
        Public Function GetMotorsByCarTypeManuIdTerm2(p As ParamMotorsByCarTypeManuIdTerm) As List(Of A4MotorsByCarTypeManuIdTerm)
            Dim ids = (From c In Cars(p.CarType, p.CountriesCarSelection) Where MakeOf(c) = p.ManuId From m In c.@motors.Split(" "c) Select m).ToList()
            Return (From m In VehicleRows("motor")
                    Where ids.Contains(m.@id) AndAlso If(p.SearchExact, String.Equals(m.@code, p.MotorCode, StringComparison.OrdinalIgnoreCase),
                                                         m.@code.IndexOf(p.MotorCode, StringComparison.OrdinalIgnoreCase) >= 0)
                    Select New A4MotorsByCarTypeManuIdTerm With {.MotorId = CLng(m.@id), .MotorCode = m.@code}).ToList()
        End Function

        Public Function GetVehicleIdsByMotor2(p As ParamVehicleIdsByMotor2) As List(Of A4VehicleIdsByMotor2)
            Return (From c In Cars(p.CarType, p.CountriesCarSelection) Where c.@motors.Split(" "c).Contains(p.MotorId.ToString())
                    Select New A4VehicleIdsByMotor2 With {.CarId = CLng(c.@id)}).ToList()
        End Function
    End Class
End Namespace

Namespace A4Library.Originals.Eurotax
    Partial Public Class EurotaxFunctions
        Public Shared Function GetEurotaxModelTypesByMakeModels(p As ParamEurotaxByMakeAndModel) As A4EurotaxModelType()
            Return (From t In A4TecdocService2.VehicleRows("etype") Where t.@make = p.MakeCode AndAlso t.@model = p.ModelCode
                    Select New A4EurotaxModelType With {.MakeCode = t.@make, .ModelCode = t.@model, .ModelTypeCode = t.@code,
                        .Description = t.@description, .ImportStart = t.@from, .ImportEnd = t.@to}).ToArray()
        End Function
    End Class
End Namespace
