// Plastic: a material effect of the creation panel's Materials tab. One colour, lit from one
// direction, with a white highlight.
float Script : STANDARDSGLOBAL <
        string UIWidget = "none";
        string ScriptClass = "object";
        string ScriptOrder = "standard";
        string ScriptOutput = "color";
        string UIName = "Plastic";
> = 0.8;

float4x4 WorldViewProjection : WORLDVIEWPROJECTION <
        string UIWidget = "none";
>;
float4x4 World : WORLD <
        string UIWidget = "none";
>;

float4 SurfaceColor <
        string UIName = "Surface Color";
        string UIWidget = "color";
> = {0.8, 0.1, 0.1, 1.0};

float3 LightDirection <
        string UIName = "Light Direction";
        string UIWidget = "vector";
> = {0.577, -0.577, 0.577};

float Shininess <
        string UIName = "Shininess";
        string UIWidget = "slider";
        float UIMin = 1;
        float UIMax = 64;
        float UIStep = 1;
> = 16;

struct PlasticVertex
{
    float4 Position : POSITION;
    float3 Normal : TEXCOORD0;
};

PlasticVertex PlasticVS(float4 Position : POSITION, float3 Normal : NORMAL)
{
    PlasticVertex Out;
    Out.Position = mul(Position, WorldViewProjection);
    Out.Normal = normalize(mul(Normal, (float3x3)World));
    return Out;
}

float4 PlasticPS(float3 Normal : TEXCOORD0) : COLOR
{
    float3 N = normalize(Normal);
    float Light = saturate(dot(N, -LightDirection));
    float Highlight = pow(saturate(dot(reflect(LightDirection, N), float3(0, 0, -1))), Shininess);
    return float4(SurfaceColor.rgb * (0.2 + 0.8 * Light) + Highlight.xxx, SurfaceColor.a);
}

technique Plastic
{
    pass P0
    {
        VertexShader = compile vs_2_0 PlasticVS();
        PixelShader = compile ps_2_0 PlasticPS();
    }
}
