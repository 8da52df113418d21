' Sets the cloud role name on each telemetry item passed to Initialize to one fixed value.
Imports Microsoft.ApplicationInsights.Channel
Imports Microsoft.ApplicationInsights.Extensibility

Public Class CloudRoleNameTelemetryInitializer
    Implements ITelemetryInitializer

    Public Sub Initialize(ByVal telemetry As ITelemetry) Implements ITelemetryInitializer.Initialize
        ' Overwrites any role name already set on the item.
        telemetry.Context.Cloud.RoleName = "PosLink"
    End Sub
End Class
