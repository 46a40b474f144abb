// Tint: a scene effect of the creation panel's Scene Effects tab. After the scene is drawn, it
// blends one colour over the whole screen.
float Script : STANDARDSGLOBAL <
        string UIWidget = "none";
        string ScriptClass = "scene";
        string ScriptOrder = "postprocess";
        string ScriptOutput = "color";
        string UIName = "Tint";
> = 0.8;

float4 TintColor <
        string UIName = "Tint Color";
        string UIWidget = "color";
> = {0.2, 0.4, 1.0, 1.0};

float Strength <
        string UIName = "Strength";
        string UIWidget = "slider";
        float UIMin = 0;
        float UIMax = 1;
        float UIStep = 0.05;
> = 0.25;

float4 TintPS() : COLOR
{
    return float4(TintColor.rgb, Strength);
}

technique Tint
{
    pass P0
    {
        AlphaBlendEnable = true;
        SrcBlend = SrcAlpha;
        DestBlend = InvSrcAlpha;
        PixelShader = compile ps_2_0 TintPS();
    }
}
