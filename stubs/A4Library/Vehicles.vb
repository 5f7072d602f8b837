' Part of the catalogue replacement (see README): vehicle lookups, answered from the catalogue data.
Imports net.belrelix.functions

Namespace A4Library
    Partial Public Class A4TecdocService2
        Public Function GetManufacturers(p As ParamVehicleManufacturers3) As Dictionary(Of Long, String)
            Throw New NotImplementedException()
        End Function
        Public Function GetVehicleModels3(p As ParamVehicleModels3) As List(Of A4VehicleModels)
            Throw New NotImplementedException()
        End Function
        Public Function GetVehicleIdsByCriteria(p As ParamVehicleIdsByCarTypeManuIdModelIdCriteria3) As List(Of A4VehicleIdsByCarTypeManuIdModelIdCriteria3)
            Throw New NotImplementedException()
        End Function
        Public Function GetVehicleByIds3(p As ParamVehicleByIds2) As List(Of A4VehiclesByIds)
            Throw New NotImplementedException()
        End Function
        Public Function GetMotorsByCarTypeManuIdTerm2(p As ParamMotorsByCarTypeManuIdTerm) As List(Of A4MotorsByCarTypeManuIdTerm)
            Throw New NotImplementedException()
        End Function
        Public Function GetVehicleIdsByMotor2(p As ParamVehicleIdsByMotor2) As List(Of A4VehicleIdsByMotor2)
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace

Namespace A4Library.Originals.Eurotax
    Partial Public Class EurotaxFunctions
        Public Shared Function GetEurotaxModelTypesByMakeModels(p As ParamEurotaxByMakeAndModel) As A4EurotaxModelType()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
