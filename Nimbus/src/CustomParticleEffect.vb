' Builds batches of particles for preset visual effects and appends them to a caller's particle
' list. Each shared method reads the particle budget, live count, range and speed from a
' ParticleSystem. The fire and smoke methods top the list up to the budget on every call, while
' the explosion, flare and implosion methods refill only once no particle is live. Each new
' Particle gets a position, direction, speed, start and end colours packed as ARGB integers, and a
' step of one over its range. Four of the five methods raise the shared OnEffect event with their
' type when a fresh batch begins.
Imports Microsoft.DirectX
Public Structure Particle
    ' This structure holds the important information for each indivual particle
    Dim Position As Vector3
    ''' <summary>
    ''' Starts equal to the initial ARGB value.
    ''' </summary>
    Friend CurrentColor As Integer
    Dim Direction As Vector3
    Dim Velocity As Single
    Dim Alive As Boolean
    Friend t As Single
    Friend InitialColor1 As Integer
    Friend FinalColor1 As Integer
    Friend Live As Single
    ''' <summary>
    ''' Set to 1 / Range while t starts at Range, so Range 20 gives STEPS 0.05 and t 20.
    ''' </summary>
    Friend STEPS As Single
    Public Sub New(ByVal Pos As Vector3, ByVal Dir As Vector3, ByVal Velo As Single, ByVal Range As Integer, ByVal InitialColor As Color, ByVal FinalColor As Color)
        Position = Pos 'Set position
        Direction = Dir 'Set direction
        Velocity = Velo 'Set velocity
        InitialColor1 = InitialColor.ToArgb
        FinalColor1 = FinalColor.ToArgb
        CurrentColor = InitialColor1
        ' Range is an Integer, so Single arguments such as e.Range * Rnd() are rounded before this
        ' division.
        STEPS = 1 / Range
        t = Range
        Alive = True 'Set alive to true
    End Sub
End Structure

Public Class CustomParticleEffect
    'Set of preset experimental particle effects
    Public Shared Sub FireEffect(ByVal e As ParticleSystem, ByRef Particles As List(Of Particle))
        Randomize()
        Dim i As Integer
        Dim P As Particle
        If Particles.Count = 0 Then
            RaiseEvent OnEffect(CustomParticleType.FireEffect)
        End If
        ' Adds only the gap between budget and live particles, so 300 total with 120 live adds
        ' 180.
        For i = 0 To e.NumberOfParticles - e.NumberOfLiveParticles - 1
            ' X and Z are each a [-1,1) value times a [0,1) value, which keeps them within (-1,1)
            ' and bunched near zero. The particle rises with a random upward speed in [0.5,1.5)
            ' and fades from yellow to transparent black.
            P = New Particle(New Vector3((-2 * Rnd() + 1) * Rnd(), 0, (-2 * Rnd() + 1) * Rnd()), New Vector3(0, Rnd(), 0), Rnd() + 0.5, e.Range * Rnd(), Color.Yellow, Color.FromArgb(0, Color.Black))
            Particles.Add(P)
        Next
    End Sub

    Public Shared Sub FireSmoke(ByVal e As ParticleSystem, ByRef Particles As List(Of Particle))
        Randomize()
        Dim i As Integer
        Dim P As Particle
        If Particles.Count = 0 Then
            RaiseEvent OnEffect(CustomParticleType.FireSmoke)
        End If
        For i = 0 To e.NumberOfParticles - e.NumberOfLiveParticles - 1
            ' Starts in the (0,2] square on X and Z, drifts slowly upward and fades from white at
            ' alpha 100 to transparent dark gray.
            P = New Particle(New Vector3(-2 * Rnd() + 2, 0, -2 * Rnd() + 2), New Vector3(0, 0.1, 0), e.Velocity2 * Rnd() * 1.01, e.Range, Color.FromArgb(100, Color.White), Color.FromArgb(0, Color.DarkGray))
            Particles.Add(P)
        Next
    End Sub

    Public Shared Sub SphericalExplosion(ByVal e As ParticleSystem, ByRef Particles As List(Of Particle))

        'This effect is a mathematical implementation of the spherical projection

        If e.NumberOfLiveParticles = 0 Then 'Check if particles need to be renewed
            Dim i, j As Integer
            Dim Rad, N_Meridians As Single
            Dim N_Zeniths As Integer
            Dim P As Particle
            RaiseEvent OnEffect(CustomParticleEffect.CustomParticleType.SphericalExplosion)
            ' With a budget of 500 and none live, 499 \ 50 gives 9, so the loops below add 10 rows
            ' of 50, or 500 particles.
            N_Zeniths = (e.NumberOfParticles - e.NumberOfLiveParticles - 1) \ 50
            Rad = (Math.PI) / Math.Max(N_Zeniths, 1)
            N_Meridians = (Math.PI * 2) / Math.Max(N_Zeniths, 1)
            For i = 1 To N_Zeniths + 1
                ' k is the ring radius and l the height for this row, so k*sin, l, k*cos has
                ' length one.
                Dim k As Single = Math.Sin(i * Rad)
                Dim l As Single = Math.Cos(i * Rad)
                For j = 1 To 50
                    Dim x As Single = k * Math.Sin(j * N_Meridians)
                    Dim z As Single = k * Math.Cos(j * N_Meridians)
                    Dim Random1 As Single = Rnd()
                    ' Normalize cancels the Random1 scaling, so Random1 only varies the speed,
                    ' which falls in (Velocity2, Velocity2 + 1].
                    P = New Particle(New Vector3(), Vector3.Normalize(New Vector3(x * Random1, l * Random1, z * Random1)), e.Velocity2 + (-1 * Random1 + 1), e.Range, Color.White, Color.Black)
                    Particles.Add(P)
                Next
            Next
        End If
    End Sub

    Public Shared Sub Waveflare(ByVal e As ParticleSystem, ByRef Particles As List(Of Particle))
        Randomize()
        Dim i As Integer
        If e.NumberOfLiveParticles = 0 Then
            For i = 0 To e.NumberOfParticles - 1
                ' Spaces directions evenly around the horizontal circle, so a budget of 4 gives
                ' (0,0,1), (1,0,0), (0,0,-1) and (-1,0,0).
                Dim V As Vector3 = New Vector3(Math.Sin(2 * Math.PI * i / e.NumberOfParticles), 0, Math.Cos(2 * Math.PI * i / e.NumberOfParticles))
                ' Each start point is offset into [-0.05,0) on X and Z and [-0.1,0) on Y.
                Dim P As Particle = New Particle(New Vector3(0.05 * Rnd() + -0.05, 0.1 * Rnd() + -0.1, 0.05 * Rnd() + -0.05), V, e.Velocity2, e.Range, Color.White, Color.FromArgb(0, Color.Black))
                Particles.Add(P)
            Next
        End If
    End Sub

    Public Shared Sub Implosion(ByVal e As ParticleSystem, ByRef Particles As List(Of Particle))

        'This effect is a mathematical implementation of the spherical projection

        If e.NumberOfLiveParticles = 0 Then 'Check if particles need to be renewed
            Dim i, j As Integer
            Dim Rad, N_Meridians As Single
            Dim N_Zeniths As Integer
            Dim P As Particle
            RaiseEvent OnEffect(CustomParticleEffect.CustomParticleType.Implosion)
            N_Zeniths = (e.NumberOfParticles - e.NumberOfLiveParticles - 1) \ 50
            Rad = (Math.PI) / Math.Max(N_Zeniths, 1)
            N_Meridians = (Math.PI * 2) / Math.Max(N_Zeniths, 1)
            For i = 1 To N_Zeniths + 1
                Dim k As Single = Math.Sin(i * Rad)
                Dim l As Single = Math.Cos(i * Rad)
                For j = 1 To 50
                    Dim x As Single = k * Math.Sin(j * N_Meridians)
                    Dim z As Single = k * Math.Cos(j * N_Meridians)
                    ' Places the particle on a sphere of radius Range - 0.1 around the origin, and
                    ' the direction below points back at the origin.
                    Dim Pos As New Vector3(x * (e.Range - 0.1), l * (e.Range - 0.1), z * (e.Range - 0.1))
                    P = New Particle(Pos, Vector3.Normalize(-Pos), e.Velocity2 + (-1 * Rnd() + 1), e.Range, Color.White, Color.Black)
                    Particles.Add(P)
                Next
            Next
        End If
    End Sub

    Public Enum CustomParticleType
        FireEffect
        FireSmoke
        SphericalExplosion
        WaveFlare
        Implosion
        ''' <summary>
        ''' Kept apart from the effect values 0 to 4.
        ''' </summary>
        Other = 1024
        ' The modeler's names, by the tooltips of the creation panel's effect buttons.
        Fire480 = FireEffect
        Water_Fountain = SphericalExplosion
        Fire = FireSmoke
        Exhaust = WaveFlare
        Dust = Implosion
    End Enum
    ''' <summary>
    ''' Shared, so handlers subscribe at class level and receive the effect type of every batch.
    ''' </summary>
    Public Shared Event OnEffect(ByVal EffectType As CustomParticleType)
End Class
