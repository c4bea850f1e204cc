''' <summary>
''' Holds a yaw, pitch and roll triple of Angle values and combines them axis by axis. The vector
''' constructor derives yaw and pitch from a direction and takes roll separately. The + and -
''' operators add or subtract each axis independently.
''' </summary>
Public Structure AxisAngles
    ''' <summary>
    ''' Builds a new AxisAngles from each axis's own Normal rather than changing this value's
    ''' fields.
    ''' </summary>
    Public ReadOnly Property Normal As AxisAngles
        Get
            Return New AxisAngles(Yaw.Normal, Pitch.Normal, Roll.Normal)
        End Get
    End Property
    Public Yaw, Pitch, Roll As Angle
    ''' <summary>
    ''' A direction vector carries no twist, so roll must be supplied; yaw and pitch come from
    ''' Angle.GetYaw and Angle.GetPitch of the same vector.
    ''' </summary>
    Public Sub New(vector As Windows.Media.Media3D.Vector3D, roll As Angle)
        Me.New(Angle.GetYaw(vector), Angle.GetPitch(vector), roll)
    End Sub
    Public Sub New(yaw As Angle, pitch As Angle, roll As Angle)
        Me.Yaw = yaw
        Me.Pitch = pitch
        Me.Roll = roll
    End Sub
    Public Shared Operator +(first As AxisAngles, second As AxisAngles) As AxisAngles
        Return New AxisAngles(first.Yaw + second.Yaw, first.Pitch + second.Pitch, first.Roll + second.Roll)
    End Operator
    Public Shared Operator -(first As AxisAngles, second As AxisAngles) As AxisAngles
        Return New AxisAngles(first.Yaw - second.Yaw, first.Pitch - second.Pitch, first.Roll - second.Roll)
    End Operator
    Public Overrides Function ToString() As String
        Return String.Format("Yaw: {0} Pitch: {1} Roll: {2}", Yaw.ToString, Pitch.ToString, Roll.ToString)
    End Function
End Structure
