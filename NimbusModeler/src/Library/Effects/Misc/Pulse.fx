// Pulse: a material effect of the creation panel's Effects tab (Tab = "effects", ahead of the
// name, where the panel reads it). The colour glows and fades with the time.
float Script : STANDARDSGLOBAL <
        string UIWidget = "none";
        string ScriptClass = "object";
        string ScriptOrder = "standard";
        string ScriptOutput = "color";
        string Tab = "effects";
        string UIName = "Pulse";
> = 0.8;

float4x4 WorldViewProjection : WORLDVIEWPROJECTION <
        string UIWidget = "none";
>;
float Time : TIME <
        string UIWidget = "none";
>;

float4 GlowColor <
        string UIName = "Glow Color";
        string UIWidget = "color";
> = {1.0, 0.6, 0.1, 1.0};

float Speed <
        string UIName = "Pulses per Second";
        string UIWidget = "numericupdown";
        float UIMin = 0;
        float UIMax = 10;
        float UIStep = 0.1;
> = 1;

float4 PulseVS(float4 Position : POSITION) : POSITION
{
    return mul(Position, WorldViewProjection);
}

float4 PulsePS() : COLOR
{
    float Glow = 0.5 + 0.5 * sin(6.2832 * Speed * Time);
    return float4(GlowColor.rgb * Glow, GlowColor.a);
}

technique Pulse
{
    pass P0
    {
        VertexShader = compile vs_2_0 PulseVS();
        PixelShader = compile ps_2_0 PulsePS();
    }
}
