' Builds each GLSL program the renderer uses from source text held in string literals. Each Init
' method concatenates a vertex and a fragment stage, plus tessellation-control,
' tessellation-evaluation or geometry stages where needed, and passes them with a name for the
' debug log to MakeShader or MakeShader2. The builder returns a program handle or 0. A nonzero
' handle is stored in GP.shaderProg and that field's value is returned, so after a failure the
' caller gets whatever program was stored before. Every stage that positions geometry multiplies
' as world * viewProjection * point, and all GL calls go to the context current on the calling
' thread, so they must run after one has been made current.
Imports OpenTK
Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL

''' <summary>
''' All members are Shared and the class declares no fields; the only state written outside OpenGL
''' is GP.shaderProg.
''' </summary>
Public Class GLSL

    ''' <summary>
    ''' Builds a textured-geometry program: the vertex stage forwards uv unchanged and the fragment
    ''' stage samples texture0 at the interpolated value.
    ''' </summary>
    Public Shared Function InitShader_2DTexture(ByVal st As String) As Integer
        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""

        Vert_source = "#version 400 core" & vbCrLf
        Vert_source += "uniform mat4 world;" & vbCrLf
        Vert_source += "uniform mat4 viewProjection;" & vbCrLf
        Vert_source += "in vec3 a_position;" & vbCrLf
        Vert_source += "in vec2 uv;" & vbCrLf
        Vert_source += "out vec2 vuv;" & vbCrLf
        Vert_source += "void main() {" & vbCrLf
        ' The same world * viewProjection * point order is used by every stage in this class, so
        ' the two matrix uniforms must be uploaded in a layout that suits this order for all
        ' programs alike.
        Vert_source += "gl_Position = world * viewProjection * vec4(a_position, 1.0);" & vbCrLf
        Vert_source += "vuv = uv;" & vbCrLf
        Vert_source += "}" & vbCrLf

        Frag_source = "#version 400 core" & vbCrLf
        Frag_source += "uniform sampler2D texture0;" & vbCrLf
        Frag_source += "uniform float UseTexture;" & vbCrLf
        Frag_source += "in vec2 vuv;" & vbCrLf
        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main() {" & vbCrLf
        ' UseTexture works as a sign switch: any negative value gives opaque white without reading
        ' the sampler, while 0 or above samples texture0, so -1 gives white and 0 gives the texel.
        Frag_source += "if (UseTexture <0 ){ FragColor =vec4(1.0,1.0,1.0,1.0); return;}" & vbCrLf
        Frag_source += "FragColor = texture2D(texture0, vuv);" & vbCrLf
        Frag_source += "}" & vbCrLf

        ' Both builders report every failure as 0, so 0 is the only result that leaves the stored
        ' program untouched.
        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)
        If No <> 0 Then
            GP.shaderProg = No
        End If
        ' On failure this returns the program stored earlier, which may have been built by a
        ' different Init method, so a nonzero result alone does not prove this build succeeded.
        Return GP.shaderProg


    End Function

    ''' <summary>
    ''' Builds a program for points drawn as round dots with a two-pixel border; the vertex stage
    ''' also outputs the point's own window position so the fragment stage can measure each
    ''' fragment's pixel distance from the centre.
    ''' </summary>
    Public Shared Function InitShader_Circle(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""

        Vert_source = "#version 400 core" & vbCrLf
        Vert_source += "uniform mat4 world;" & vbCrLf
        Vert_source += "uniform mat4 viewProjection;" & vbCrLf
        Vert_source += "uniform vec2 screenSize;" & vbCrLf
        Vert_source += "in vec3 position;" & vbCrLf
        Vert_source += "in vec4 color;" & vbCrLf
        Vert_source += "in float radius;" & vbCrLf
        Vert_source += "out vec4 vertex_color;" & vbCrLf
        Vert_source += "out float circleRadius;" & vbCrLf
        Vert_source += "out vec2 dotPosition;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        ' Colour and radius pass through unchanged, so they are the same for every fragment of one
        ' point.
        Vert_source += "vertex_color = color;" & vbCrLf
        Vert_source += "circleRadius = radius;" & vbCrLf
        Vert_source += "gl_Position = world * viewProjection * vec4(position , 1.0);" & vbCrLf
        ' The perspective divide gives normalized device coordinates in -1..1, and the next two
        ' lines map them to window pixels: NDC (0.5, -0.5) with screenSize (800, 600) becomes
        ' (0.75, 0.25) and then (600, 150), the space of gl_FragCoord.xy when the viewport starts
        ' at the origin and has that size.
        Vert_source += "dotPosition.xy=gl_Position.xy / gl_Position.w;" & vbCrLf
        Vert_source += "dotPosition.xy=(dotPosition.xy * 0.5) + 0.5;" & vbCrLf
        Vert_source += "dotPosition.xy *=screenSize;" & vbCrLf
        Vert_source += "}" & vbCrLf

        Frag_source = "#version 400 core" & vbCrLf
        Frag_source += "uniform float Idmaifu;" & vbCrLf
        ' No line break follows this declaration, so the next one shares its GLSL line; it still
        ' compiles because each declaration ends with its own semicolon.
        Frag_source += "uniform float IsPerspective;"
        Frag_source += "in float circleRadius;" & vbCrLf
        Frag_source += "in vec4 vertex_color;" & vbCrLf
        Frag_source += "in vec2 dotPosition;" & vbCrLf
        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        Frag_source += "FragColor = vertex_color;" & vbCrLf
        ' l is in pixels because both dotPosition and gl_FragCoord are window coordinates. With
        ' circleRadius 5, l = 3 keeps vertex_color, l = 6 falls in the ring and l = 7.5 is
        ' discarded, since the cut-off is the radius plus 2.
        Frag_source += "float l=distance(dotPosition,gl_FragCoord.xy);" & vbCrLf
        Frag_source += "if (l>circleRadius+2) discard;" & vbCrLf
        ' A positive Idmaifu returns vertex_color across the whole disc including the ring, so the
        ' ring colours below apply only when Idmaifu is 0 or less and l lies between the radius
        ' and the radius plus 2.
        Frag_source += "if ( Idmaifu>0 || l<circleRadius ) return;" & vbCrLf
        ' IsPerspective is tested below 1 first, so any value under 1, fractions such as 0.5
        ' included, gives the pale yellow ring; only values of 1 or more reach the pink ring on
        ' the next line.
        Frag_source += "if ( IsPerspective<1 ) {FragColor =vec4(1.0, 1.0, 0.5, 1.0); return;};" & vbCrLf
        Frag_source += "if ( IsPerspective>0 ) {FragColor =vec4(1.0, 0.7, 0.7 ,1.0); return;};" & vbCrLf
        Frag_source += "}" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If
        Return GP.shaderProg

    End Function

    ''' <summary>
    ''' Builds the simplest program here: positions are transformed by the shared matrices and every
    ''' fragment gets one constant colour.
    ''' </summary>
    Public Shared Function InitShader_Tri0(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""

        Vert_source = "#version 400 core" & vbCrLf
        Vert_source += "uniform mat4 world;" & vbCrLf
        Vert_source += "uniform mat4 viewProjection;" & vbCrLf
        Vert_source += "in vec3 position;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        Vert_source += "gl_Position = world * viewProjection * vec4(position, 1.0);" & vbCrLf
        Vert_source += "}" & vbCrLf

        Frag_source = "#version 400 core" & vbCrLf
        Frag_source += "uniform sampler2D texture0;" & vbCrLf
        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        ' Alpha is 0.3, so this colour shows as translucent only when blending is enabled in the
        ' GL state at draw time.
        Frag_source += "FragColor = vec4(0.7,0.1,0.2,0.3);" & vbCrLf
        Frag_source += "}" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If

        Return GP.shaderProg

    End Function


    ''' <summary>
    ''' Builds a program that samples a cubic Hermite segment on the GPU. Each input point carries
    ''' both end points, both end tangents, a colour, a dot radius and a sample count, and the
    ''' geometry stage expands it into that many dots drawn like those of InitShader_Circle.
    ''' </summary>
    Public Shared Function InitShader_エルミート曲線(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""

        Vert_source = "#version 400 core" & vbCrLf
        Vert_source += "in vec3 position0;" & vbCrLf
        Vert_source += "in vec3 position_next;" & vbCrLf
        Vert_source += "in vec3 position_vec_s;" & vbCrLf
        Vert_source += "in vec3 position_vec_e;" & vbCrLf
        Vert_source += "in vec4 color;" & vbCrLf
        Vert_source += "in float radius;" & vbCrLf
        Vert_source += "in float bunkatu;" & vbCrLf
        Vert_source += "out vec4 vertex_color;" & vbCrLf
        Vert_source += "out float circleRadius;" & vbCrLf
        ' This and the next four declarations have no line break, so they end up on one GLSL line
        ' and compile because each ends with a semicolon. They hand the segment data unchanged to
        ' the geometry stage, which reads them as one-element arrays.
        Vert_source += "out float bunkatu2;"
        Vert_source += "out vec3 position2;"
        Vert_source += "out vec3 position_next2;"
        Vert_source += "out vec3 position_vec_s2;"
        Vert_source += "out vec3 position_vec_e2;"
        Vert_source += "void main(void) {" & vbCrLf
        Vert_source += "position2 = position0;" & vbCrLf
        Vert_source += "position_next2 = position_next;" & vbCrLf
        Vert_source += "position_vec_s2 = position_vec_s;" & vbCrLf
        Vert_source += "position_vec_e2 = position_vec_e;" & vbCrLf
        Vert_source += "vertex_color = color;" & vbCrLf
        Vert_source += "circleRadius = radius;" & vbCrLf
        Vert_source += "bunkatu2 = bunkatu;" & vbCrLf
        Vert_source += "}" & vbCrLf

        Dim g_source As String

        g_source = "#version 400 core" & vbCrLf

        g_source &= "layout (points) in;" & vbCrLf
        ' The input is single points and the output is points, so each emitted vertex becomes its
        ' own dot; 32 is the declared ceiling, above the 10 points the loop can emit after the cap
        ' below.
        g_source &= "layout (points,max_vertices=32) out;" & vbCrLf

        g_source &= "uniform mat4 world;" & vbCrLf
        g_source &= "uniform mat4 viewProjection;" & vbCrLf
        g_source &= "uniform vec2 screenSize;" & vbCrLf

        g_source &= "in vec3 position2[];" & vbCrLf
        g_source &= "in vec3 position_next2[];" & vbCrLf
        g_source &= "in vec3 position_vec_s2[];" & vbCrLf
        g_source &= "in vec3 position_vec_e2[];" & vbCrLf
        g_source &= "in vec4 vertex_color[];" & vbCrLf
        g_source &= "in float circleRadius[];" & vbCrLf
        g_source &= "in float bunkatu2[];" & vbCrLf

        g_source &= "out vec4 vertex_color2;" & vbCrLf
        g_source &= "out float circleRadius2;" & vbCrLf
        g_source &= "out vec2 dotPosition2;" & vbCrLf

        g_source &= "void main(){" & vbCrLf

        ' int() truncates toward zero, so 4.9 gives 4; a count of 0 or less skips the loop and the
        ' point produces nothing, and anything above 10 is cut to 10. gl_InvocationID is 0 because
        ' no invocation count is declared, which is the only valid index into these single-point
        ' arrays.
        g_source &= "int bunkatu20 = int(bunkatu2[gl_InvocationID]);" & vbCrLf
        g_source &= "if (bunkatu20>10) bunkatu20=10;" & vbCrLf
        g_source &= "vec3 p_0 = position2[gl_InvocationID];" & vbCrLf
        g_source &= "vec3 p_1 = position_next2[gl_InvocationID];" & vbCrLf
        g_source &= "vec3 v_0 = position_vec_s2[gl_InvocationID];" & vbCrLf
        g_source &= "vec3 v_1 = position_vec_e2[gl_InvocationID];" & vbCrLf
        g_source &= "vec3 r;" & vbCrLf
        g_source &= "float s1=0.0;" & vbCrLf
        ' With the default start of 0 and step of 0.2, the samples fall at s = 0.2, 0.4 and so on,
        ' so a count of 5 gives 0.2 to 1.0, ending exactly at p_1 and never drawing p_0.
        g_source &= "float sa=0.2;" & vbCrLf
        ' For bunkatu 4, s1 starts at 0.03 and grows by 0.22 before each point, giving 0.25, 0.47,
        ' 0.69 and 0.91; for bunkatu 3 it gives 0.25, 0.59 and 0.93. The end values s=0 and s=1
        ' are never emitted.
        g_source &= "if (bunkatu20==4) {s1=0.03; sa=0.22;}" & vbCrLf
        g_source &= "if (bunkatu20==3) {s1=-0.09; sa=0.34;};" & vbCrLf
        g_source &= "for (int i=0; i<bunkatu20; i++){" & vbCrLf
        ' Outputs are undefined after each EmitVertex, so they are written again for every point.
        g_source &= "vertex_color2 = vertex_color[gl_InvocationID];" & vbCrLf
        g_source &= "circleRadius2 = circleRadius[gl_InvocationID];" & vbCrLf
        ' s1 is advanced before it is used, so no sample is ever taken at the starting value.
        g_source &= "s1 += sa;" & vbCrLf
        g_source &= "float s2 = pow(s1,2.0);" & vbCrLf
        g_source &= "float s3 = pow(s1,3.0);" & vbCrLf
        ' h1 to h4 are the cubic Hermite basis functions. At s = 0.5, s2 = 0.25 and s3 = 0.125,
        ' giving h1 = 0.5, h2 = 0.5, h3 = 0.125 and h4 = -0.125, so the point is the midpoint of
        ' p_0 and p_1 moved by one eighth of (v_0 - v_1). At s = 1, h2 is 1 and the others are 0,
        ' which gives p_1 exactly.
        g_source &= "float h1 = 2.0 * s3 -3.0 * s2 + 1.0;" & vbCrLf
        g_source &= "float h2 = -2.0 * s3 +3.0 * s2;" & vbCrLf
        g_source &= "float h3 = s3 -2.0 * s2 + s1;" & vbCrLf
        g_source &= "float h4 = s3 - s2;" & vbCrLf
        ' Each axis is blended with the same four weights, which equals p_0*h1 + p_1*h2 + v_0*h3 +
        ' v_1*h4 on the whole vector.
        g_source &= "r.x = p_0.x * h1 + p_1.x * h2 + v_0.x * h3 + v_1.x * h4;" & vbCrLf
        g_source &= "r.y = p_0.y * h1 + p_1.y * h2 + v_0.y * h3 + v_1.y * h4;" & vbCrLf
        g_source &= "r.z = p_0.z * h1 + p_1.z * h2 + v_0.z * h3 + v_1.z * h4;" & vbCrLf
        g_source &= "gl_Position = world * viewProjection * vec4(r, 1.0);" & vbCrLf
        ' Converted to window pixels as in InitShader_Circle, so the fragment stage can compare it
        ' with gl_FragCoord.
        g_source &= "dotPosition2.xy=gl_Position.xy / gl_Position.w;" & vbCrLf
        g_source &= "dotPosition2.xy=(dotPosition2.xy * 0.5) + 0.5;" & vbCrLf
        g_source &= "dotPosition2.xy *=screenSize;" & vbCrLf
        g_source &= "EmitVertex();" & vbCrLf
        g_source &= "}" & vbCrLf
        ' With a points output layout each EmitVertex is already a separate point; EndPrimitive
        ' closes the output once the loop is done.
        g_source &= "EndPrimitive();" & vbCrLf
        g_source &= "}" & vbCrLf
        g_source &= ""

        Frag_source = "#version 400 core" & vbCrLf
        Frag_source += "in float circleRadius2;" & vbCrLf
        Frag_source += "in vec4 vertex_color2;" & vbCrLf
        Frag_source += "in vec2 dotPosition2;" & vbCrLf
        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        Frag_source += "FragColor = vertex_color2;" & vbCrLf
        Frag_source += "float l=distance(dotPosition2,gl_FragCoord.xy);" & vbCrLf
        ' Same ring rule as the circle program: inside circleRadius2 the point colour is kept, up
        ' to 2 pixels beyond it a fixed olive with alpha 0.4 is used, and farther out the fragment
        ' is discarded. No uniform turns this ring off.
        Frag_source += "if (l>circleRadius2+2) discard;" & vbCrLf
        Frag_source += "if (l>circleRadius2 ) FragColor =vec4(0.64,0.55,0.0,0.4);" & vbCrLf
        Frag_source += "}" & vbCrLf

        ' MakeShader2 decides about the tessellation stages from their own sources only, so this
        ' vertex-geometry-fragment program gets no TCS or TES. MakeShader would create and attach
        ' TCS and TES whenever any of the three optional sources is non-empty.
        Dim No As Integer = MakeShader2(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If

        Return GP.shaderProg

    End Function

    ''' <summary>
    ''' Builds a program that turns one point per patch into a tessellated sphere. The point's xyz
    ''' is the centre and its w the radius; the evaluation stage places each vertex with spherical
    ''' coordinates and derives a normal by finite differences.
    ''' </summary>
    Public Shared Function Initshader_球(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""

        Vert_source = "#version 400" & vbCrLf
        ' position is a vec4 whose w carries the radius, read back in the evaluation stage as
        ' gl_in[0].gl_Position.w, so w is not used as a homogeneous coordinate here.
        Vert_source += "in vec4 position;" & vbCrLf
        Vert_source += "in vec4 id;" & vbCrLf

        Vert_source += "out vec4 id1;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        Vert_source += "id1=id;" & vbCrLf
        ' No transform is applied here; world and viewProjection are applied only after the
        ' surface point has been built in the evaluation stage.
        Vert_source += "gl_Position = position;" & vbCrLf
        Vert_source += "}" & vbCrLf

        tcs_source += "#version 400" & vbCrLf
        ' One output control point per patch means only invocation 0 runs, and it alone sets the
        ' levels; the later stages read only control point 0 of each patch.
        tcs_source += "layout(vertices=1) out;" & vbCrLf
        tcs_source += "in vec4 id1[];" & vbCrLf
        tcs_source += "out vec4 id2[];" & vbCrLf
        tcs_source += "void main(){" & vbCrLf
        tcs_source += "gl_out[gl_InvocationID].gl_Position = gl_in[gl_InvocationID].gl_Position;" & vbCrLf
        tcs_source += "id2[gl_InvocationID] = id1[gl_InvocationID];" & vbCrLf

        ' In the quads domain, outer levels 0 and 2 cut the edges u = 0 and u = 1, the seam
        ' meridians here, and get 16 segments. Outer levels 1 and 3 cut v = 0 and v = 1, which
        ' evaluate_patch collapses into the poles, and get 4. The inner 16 by 16 sets the grid
        ' over the rest of the sphere.
        tcs_source += "float bunkatu = 16.0;" & vbCrLf
        tcs_source += "if (gl_InvocationID==0) {" & vbCrLf
        tcs_source += "gl_TessLevelOuter[0] = 4;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[1] = bunkatu;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[2] = bunkatu;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[3] = 4;" & vbCrLf
        tcs_source += "gl_TessLevelInner[0] = bunkatu;" & vbCrLf
        tcs_source += "gl_TessLevelInner[1] = bunkatu;" & vbCrLf
        tcs_source += "}" & vbCrLf

        tcs_source += "}" & vbCrLf

        tes_source += "#version 400" & vbCrLf
        ' equal_spacing keeps the integer levels exactly as given; cw sets the winding of the
        ' generated triangles and so decides which side GL treats as front-facing.
        tes_source += "layout(quads, equal_spacing, cw) in;" & vbCrLf
        tes_source += "uniform mat4 world;" & vbCrLf
        tes_source += "uniform mat4 viewProjection;" & vbCrLf
        tes_source += "in vec4 id2[];" & vbCrLf
        tes_source += "out vec4 id3;" & vbCrLf
        ' vuv is the raw tessellation coordinate, 0..1 in both directions.
        tes_source += "out vec2 vuv;" & vbCrLf
        tes_source += "out vec3 normal;" & vbCrLf

        tes_source += "vec4 evaluate_patch(vec2 at,float r) {" & vbCrLf
        ' at.y runs from the pole at v = 0 (y = -r) toward the other pole; at.x sweeps around the
        ' y axis. The constants 3.15159 and 6.38319 are slightly above pi and 2 pi, so v = 1
        ' passes a little beyond the top pole and u = 1 overlaps the u = 0 column by about 0.1
        ' rad. At at = (0.25, 0.5) with r = 2, the result is about (-0.05, 0.01, 2.0).
        tes_source += "float PI=3.14159+0.01;" & vbCrLf
        tes_source += "float PI2=6.28319+0.1;" & vbCrLf
        tes_source += "float yr=PI*at.y;" & vbCrLf
        tes_source += "float x1=cos(PI2*at.x)*r*sin(yr);" & vbCrLf
        tes_source += "float y1=-cos(yr)*r;" & vbCrLf
        tes_source += "float z1=sin(PI2*at.x)*r*sin(yr);" & vbCrLf
        tes_source += "return vec4(x1,y1,z1,1.0);" & vbCrLf
        tes_source += "}" & vbCrLf

        tes_source += "void main(){" & vbCrLf
        ' The first control point's id is copied, so every vertex and fragment of one sphere
        ' carries the same value.
        tes_source += "id3 = id2[0];" & vbCrLf
        tes_source += "vuv = gl_TessCoord.xy;" & vbCrLf
        ' The centre is built with w = 0, so adding the offset from evaluate_patch, whose w is 1,
        ' gives a point with w = 1 rather than 1 plus the radius.
        tes_source += "vec4 zhongxin = vec4(gl_in[0].gl_Position.xyz,0);" & vbCrLf
        tes_source += "vec4 p1 = zhongxin + evaluate_patch(gl_TessCoord.xy,gl_in[0].gl_Position.w);" & vbCrLf
        ' Normals come from finite differences: the surface is evaluated again 0.001 further along
        ' u and along v, and the cross product of the two small steps is normalized. The order
        ' cross(ve1, ve2) sets which way the normal points; swapping the arguments flips it.
        tes_source += "vec4 p2 = zhongxin + evaluate_patch(gl_TessCoord.xy + vec2(0.001,0),gl_in[0].gl_Position.w);" & vbCrLf
        tes_source += "vec4 p3 = zhongxin + evaluate_patch(gl_TessCoord.xy + vec2(0,0.001),gl_in[0].gl_Position.w);" & vbCrLf

        tes_source += "vec3 ve1 = p2.xyz - p1.xyz;" & vbCrLf
        tes_source += "vec3 ve2 = p3.xyz - p1.xyz;" & vbCrLf
        tes_source += "normal = normalize(cross(ve1,ve2));" & vbCrLf
        tes_source += "gl_Position = world * viewProjection * p1;" & vbCrLf
        tes_source += "}" & vbCrLf

        Dim g_source As String = ""
        Frag_source = "#version 400" & vbCrLf
        Frag_source += "uniform sampler2D texture0;" & vbCrLf
        Frag_source += "uniform vec3 LightPosition;" & vbCrLf
        Frag_source += "in vec4 id3;" & vbCrLf
        Frag_source += "in vec2 vuv;" & vbCrLf
        Frag_source += "in vec3 normal;" & vbCrLf
        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        ' An id3.y above -1 overrides everything with flat red; only values of -1 or below reach
        ' the gradient.
        Frag_source += "if (id3.y > -1 ) { FragColor= vec4(0.945,0,0,1.0); return;}" & vbCrLf
        Frag_source += "vec2 vuv2 = vec2(1-vuv.x , 1-vuv.y);" & vbCrLf
        Frag_source += "vuv2.x +=0.3;" & vbCrLf
        Frag_source += "if (vuv2.x>1) {vuv2.x -=1.0;}" & vbCrLf

        Frag_source += "vec4 yel = vec4(1,1,0,1);" & vbCrLf
        Frag_source += "vec4 org = vec4(1,0.5,0,1);" & vbCrLf
        ' The gradient uses vuv.y: |sin(v*3.14)| is 0 at v = 0, about 1 at v = 0.5 and near 0 at v
        ' = 1, so both poles are yellow and the middle orange. For example, v = 0.25 gives about
        ' 0.71, mostly orange.
        Frag_source += "vec4 color=  mix(yel , org, abs(sin(vuv.y*3.14)));" & vbCrLf
        ' A positive id3.x mixes in magenta: mix(magenta, color, 0.6) keeps 60% of the gradient,
        ' so yellow (1,1,0) becomes (1,0.6,0.4).
        Frag_source += "if (id3.x >0 ) { color= mix(vec4(1,0,1,1),color,0.6);}" & vbCrLf
        Frag_source += "FragColor =  color; return;" & vbCrLf

        Frag_source += "vec3 light = normalize(LightPosition);"
        Frag_source += "float l1;" & vbCrLf
        Frag_source += "l1 = clamp(-dot(normal , light), 0.0, 1.0);" & vbCrLf

        Frag_source += "if (l1  > 0.8) {" & vbCrLf
        Frag_source += "color = color + vec4(0.5,0.5,0.5,0);" & vbCrLf
        Frag_source += "};" & vbCrLf
        Frag_source += "FragColor =  color;" & vbCrLf
        Frag_source += "}" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If
        Return GP.shaderProg

    End Function

    ''' <summary>
    ''' Builds a program for dashed red lines in the z = 0 plane. Each vertex carries a second
    ''' point, and the distance between the two, interpolated along the line, drives the dash
    ''' pattern.
    ''' </summary>
    Public Shared Function InitShader_Line破線(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""

        Vert_source = "#version 400 core" & vbCrLf
        Vert_source += "uniform mat4 world;" & vbCrLf
        Vert_source += "uniform mat4 viewProjection;" & vbCrLf
        Vert_source += "in vec2 position;" & vbCrLf
        Vert_source += "in vec2 position2;" & vbCrLf
        Vert_source += "out float leng;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        ' The distance is measured in untransformed units, so dash spacing follows model length,
        ' not screen length. If one end's position2 equals its own position and the other end's
        ' position2 is the first end, leng runs from 0 to the segment length along the line.
        Vert_source += "leng=distance(position,position2);" & vbCrLf
        Vert_source += "gl_Position = world * viewProjection * vec4(position, 0,1.0);" & vbCrLf
        Vert_source += "}" & vbCrLf

        Frag_source = "#version 400 core" & vbCrLf
        Frag_source += "in float leng;" & vbCrLf
        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        Frag_source += "FragColor = vec4(0,0,0,1.0);" & vbCrLf
        ' Dashes repeat every 0.04 of leng: after scaling by 100 and taking mod 4, the lower half
        ' becomes opaque red (black with red set to 1) and the upper half is discarded. For
        ' example, 0.013 gives 1.3 and is drawn, 0.025 gives 2.5 and is dropped, and 0.041 gives
        ' 0.1 and is drawn again.
        Frag_source += "float len=leng*100;" & vbCrLf
        Frag_source += "if (mod(len , 4)<2) {FragColor.x=1;return;}" & vbCrLf
        Frag_source += "discard;" & vbCrLf
        Frag_source += "}" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If

        Return GP.shaderProg

    End Function

    ''' <summary>
    ''' Builds a program for lines coloured per vertex, with an optional screen-space texture fill
    ''' and an optional brightening.
    ''' </summary>
    Public Shared Function InitShader_Line(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""


        Vert_source = "#version 400 core" & vbCrLf
        Vert_source += "uniform mat4 world;" & vbCrLf
        Vert_source += "uniform mat4 viewProjection;" & vbCrLf
        Vert_source += "in vec3 position;" & vbCrLf
        Vert_source += "in vec4 color;" & vbCrLf
        Vert_source += "out vec4 vertex_color;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        Vert_source += "vertex_color = color;" & vbCrLf
        Vert_source += "gl_Position = world * viewProjection * vec4(position, 1.0);" & vbCrLf
        Vert_source += "}" & vbCrLf

        Frag_source = "#version 400 core" & vbCrLf
        ' UseTexture and f1a are ints here, unlike the float UseTexture in InitShader_2DTexture
        ' and InitShader_Tess曲線, so they have to be set with the integer uniform calls.
        Frag_source += "uniform int UseTexture;" & vbCrLf
        Frag_source += "uniform int f1a;" & vbCrLf
        Frag_source += "uniform sampler2D texture0;" & vbCrLf
        Frag_source += "in vec4 vertex_color;" & vbCrLf
        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        Frag_source += "FragColor = vertex_color;" & vbCrLf
        Frag_source += "if (UseTexture>0) {" & vbCrLf
        ' The texture coordinate comes from window pixels divided by 4, not from the geometry: the
        ' pixel centred at (10.5, 6.5) samples (2.625, 1.625). The pattern therefore stays fixed
        ' on screen, and how it repeats depends on the sampler's wrap mode.
        Frag_source += "vec4 gl1 = texture2D(texture0, gl_FragCoord.xy/4);" & vbCrLf
        Frag_source += "FragColor =gl1;" & vbCrLf
        Frag_source += "}" & vbCrLf
        ' Adds 0.4 to the red, green and blue of whichever colour was chosen, texture or vertex,
        ' and leaves alpha unchanged.
        Frag_source += "if (f1a >0) FragColor.rgb += 0.4;" & vbCrLf
        Frag_source += "}" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If

        Return GP.shaderProg

    End Function

    ''' <summary>
    ''' Builds the surface program for plain triangles. Per-vertex ids, texture coordinates and
    ''' normals feed a fragment stage that chooses among a flat id colour, id colour or pict00 texel
    ''' with hit lightening, a box-projected tex0 overlay, a back-face tint and a light highlight.
    ''' </summary>
    Public Shared Function InitShader_三四角形1(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""

        Vert_source = "#version 400 core" & vbCrLf
        Vert_source += "uniform mat4 world;" & vbCrLf
        Vert_source += "uniform mat4 viewProjection;" & vbCrLf
        Vert_source += "in vec3 position;" & vbCrLf
        Vert_source += "in vec2 texpos; out vec2 texpos2;" & vbCrLf
        Vert_source += "in vec4 id; out vec4 id2;" & vbCrLf
        Vert_source += "in vec3 normal; out vec3 normal2;" & vbCrLf
        Vert_source += "out vec3 z3d;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        Vert_source += "texpos2=texpos;" & vbCrLf
        Vert_source += "id2=id;" & vbCrLf
        Vert_source += "normal2=normal;" & vbCrLf
        Vert_source += "gl_Position = world * viewProjection * vec4(position, 1.0);" & vbCrLf
        ' z3d keeps the untransformed position, so the fragment stage tests the overlay box in
        ' model coordinates.
        Vert_source += "z3d = position;" & vbCrLf
        Vert_source += "}" & vbCrLf

        Frag_source = "#version 400 core" & vbCrLf
        Frag_source += "in vec2 texpos2;" & vbCrLf
        Frag_source += "in vec4 id2;" & vbCrLf
        Frag_source += "in vec3 normal2;" & vbCrLf
        Frag_source += "in vec3 z3d;" & vbCrLf
        Frag_source += "uniform sampler2D pict00;" & vbCrLf
        Frag_source += "uniform sampler2D tex0;" & vbCrLf
        Frag_source += "uniform float IsUseKaotouei;" & vbCrLf
        Frag_source += "uniform vec3 brushcolor;" & vbCrLf
        Frag_source += "uniform vec3 LightPosition;" & vbCrLf
        Frag_source += "uniform vec3 HighLightColor;" & vbCrLf
        Frag_source += "uniform float P_uramen;" & vbCrLf
        Frag_source += "uniform float IsHighlightOn;" & vbCrLf
        Frag_source += "uniform vec4 pict2d_wh;" & vbCrLf
        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        ' id2.xyz is used as an opaque colour, and id2.w acts as a three-way flag: negative draws
        ' that colour alone, positive marks a hit, and zero is plain.
        Frag_source += "vec4 f1=vec4(vec3(id2.xyz),1.0);" & vbCrLf
        Frag_source += "bool IsIDmaifu =(id2.w < 0);" & vbCrLf
        Frag_source += "bool IsHit =(id2.w > 0);" & vbCrLf
        Frag_source += "if (IsIDmaifu) {FragColor= f1; return;}" & vbCrLf

        Frag_source += "vec4 gl1;" & vbCrLf
        Frag_source += "float x11;" & vbCrLf
        Frag_source += "float y11;" & vbCrLf
        ' The while (true) block runs once: break continues to the overlay code after it and
        ' return ends the fragment, so the untextured and textured paths share everything that
        ' follows.
        Frag_source += "while (true){" & vbCrLf
        ' A texpos2.x below -9.9 marks untextured geometry: the id colour becomes the base, and a
        ' hit returns it mixed 40% toward white, turning (0.5,0,0) into (0.7,0.4,0.4).
        Frag_source += "if ( texpos2.x<-9.9 ) {" & vbCrLf
        Frag_source += "gl1=f1;" & vbCrLf
        Frag_source += "if (IsHit) { FragColor= mix(gl1,vec4(1.0, 1.0, 1.0, 1.0),0.4); return;} else break;}" & vbCrLf
        Frag_source += "gl1 = texture2D(pict00, texpos2);" & vbCrLf
        ' A textured hit returns 60% id colour and 40% texel.
        Frag_source += "if (IsHit) { FragColor= mix(f1,gl1,0.4); return;}" & vbCrLf
        Frag_source += "break;}" & vbCrLf

        Frag_source += "vec4 gl2=vec4(0,0,0,0);" & vbCrLf
        Frag_source += "bool fg01=false;" & vbCrLf
        ' The brush match needs both the same direction, a cosine above 0.999995, and red within
        ' 0.003, because the direction test alone cannot tell (0.2,0.2,0.2) from (0.4,0.4,0.4).
        Frag_source += "float dot1= dot(normalize(brushcolor),normalize(f1.xyz));" & vbCrLf
        Frag_source += "if ( texpos2.x<-9.9 &&  (dot1>0.999995) && abs(brushcolor.r -f1.x)<0.003) {fg01=true;}" & vbCrLf
        ' Textured fragments join the overlay only when IsUseKaotouei is exactly 1; a value above
        ' 1, tested next, takes every fragment inside the box regardless of fg01.
        Frag_source += "if (texpos2.x>-10.0 && ( IsUseKaotouei ==1.0)) {fg01=true;}" & vbCrLf
        ' All four bounds are strict: pict2d_wh.x is the upper z bound and .y the lower, while .z
        ' is the lower y bound and .w the upper.
        Frag_source += "if ((fg01==true || IsUseKaotouei > 1 ) && z3d.z < pict2d_wh.x && z3d.z > pict2d_wh.y && z3d.y > pict2d_wh.z && z3d.y < pict2d_wh.w) { " & vbCrLf
        ' The overlay coordinates come from smoothstep, so they change slowly near the box edges
        ' and fast in the middle. With pict2d_wh.z = 0, .w = 2 and z3d.y = 0.5, t = 0.25 and y11 =
        ' 0.15625, sampled at v = 0.84375 after the flip, which puts the upper y edge at v = 0.
        Frag_source += "x11=smoothstep(pict2d_wh.x,pict2d_wh.y,z3d.z);" & vbCrLf
        Frag_source += "y11=smoothstep(pict2d_wh.z,pict2d_wh.w,z3d.y);" & vbCrLf

        Frag_source += "gl2=texture2D(tex0, vec2(x11, 1.0-y11 ));" & vbCrLf
        Frag_source += "}" & vbCrLf

        ' Alpha-over composite: outside the box gl2 stays all zeros and gl1 is kept; a texel with
        ' alpha 1 replaces it and alpha 0.5 blends half and half.
        Frag_source += "gl1=mix(gl1,gl2,gl2.a);" & vbCrLf
        ' When P_uramen is positive, back-facing fragments get a 50% red tint.
        Frag_source += "if (P_uramen > 0 && gl_FrontFacing == false ) { gl1= mix(vec4(1.0,0.0,0.0,1.0),gl1,0.5);}" & vbCrLf

        Frag_source += "vec3 light = normalize(LightPosition);"
        ' The normal is negated before the dot product. The highlight fires on front faces whose
        ' clamped value exceeds 0.8, within about 37 degrees, and it adds half of HighLightColor
        ' and 1.0 to alpha.
        Frag_source += "float l1 =dot(-normal2 , light);" & vbCrLf
        Frag_source += "l1 = clamp(l1, 0, 1);" & vbCrLf
        Frag_source += "if (IsHighlightOn >0 &&  l1 > 0.8  && gl_FrontFacing == true ) {" & vbCrLf
        Frag_source += "FragColor = gl1 + vec4(HighLightColor/2,1.0);" & vbCrLf
        Frag_source += "} else FragColor =gl1;" & vbCrLf
        Frag_source += "}" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If
        Return GP.shaderProg

    End Function

    ''' <summary>
    ''' Builds a tessellated curved triangle from six control points per patch: corners 0, 2 and 4
    ''' with edge points 1, 3 and 5, evaluated as quadratic Béziers over a quads domain whose v = 1
    ''' edge collapses onto point 4. Levels follow each edge's projected length, and the fragment
    ''' stage maps a rotated, scaled and shifted pict00 onto the patch with the same id, overlay,
    ''' tint and highlight logic as InitShader_三四角形1.
    ''' </summary>
    Public Shared Function Initshader_tri(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""

        Vert_source = "#version 400" & vbCrLf
        Vert_source += "in vec3 position;" & vbCrLf
        Vert_source += "in vec4 id;" & vbCrLf
        Vert_source += "out vec4 id1;" & vbCrLf
        ' pt and pt_2 carry the texture placement: pt.x is an angle in degrees, pt.y and pt.z are
        ' scale divisors, and pt.w and pt_2 are offsets. Only control point 0's values reach the
        ' fragments, and a negative pt.y means untextured.
        Vert_source += "in vec4 pt;" & vbCrLf
        Vert_source += "out vec4 pt1;" & vbCrLf
        Vert_source += "in float pt_2;" & vbCrLf
        Vert_source += "out float pt_21;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        Vert_source += "id1=id;" & vbCrLf
        Vert_source += "pt1=pt;" & vbCrLf
        Vert_source += "pt_21=pt_2;" & vbCrLf
        ' Positions stay in model space; the control stage projects them only to size the
        ' tessellation, and the evaluation stage transforms the final surface points.
        Vert_source += "gl_Position = vec4(position, 1.0);" & vbCrLf
        Vert_source += "}" & vbCrLf

        tcs_source += "#version 400" & vbCrLf
        ' Six output control points, one per invocation: each invocation copies its own point and
        ' data, and only invocation 0 computes the levels.
        tcs_source += "layout(vertices=6) out;" & vbCrLf
        tcs_source += "uniform mat4 world;" & vbCrLf
        tcs_source += "uniform mat4 viewProjection;" & vbCrLf
        tcs_source += "in vec4 id1[];" & vbCrLf
        tcs_source += "out vec4 id2[];" & vbCrLf
        tcs_source += "in vec4 pt1[];" & vbCrLf
        tcs_source += "out vec4 pt2[];" & vbCrLf
        tcs_source += "in float pt_21[];" & vbCrLf
        tcs_source += "out float pt_22[];" & vbCrLf

        tcs_source += "void main(){" & vbCrLf
        tcs_source += "gl_out[gl_InvocationID].gl_Position = gl_in[gl_InvocationID].gl_Position;" & vbCrLf
        tcs_source += "id2[gl_InvocationID] = id1[gl_InvocationID];" & vbCrLf
        tcs_source += "pt2[gl_InvocationID] = pt1[gl_InvocationID];" & vbCrLf
        tcs_source += "pt_22[gl_InvocationID] = pt_21[gl_InvocationID];" & vbCrLf

        tcs_source += "if (gl_InvocationID==0) {" & vbCrLf

        ' The points are projected into clip space without dividing by w, so the lengths below are
        ' 4D distances that include w and depth, not pure screen lengths.
        tcs_source += "vec4 s2_0 = world * viewProjection * gl_in[0].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_1 = world * viewProjection * gl_in[1].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_2 = world * viewProjection * gl_in[2].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_3 = world * viewProjection * gl_in[3].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_4 = world * viewProjection * gl_in[4].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_5 = world * viewProjection * gl_in[5].gl_Position;" & vbCrLf

        tcs_source += "float bunkatu0 = 3.0;" & vbCrLf
        tcs_source += "float bunkatu1 = 3.0;" & vbCrLf
        tcs_source += "float bunkatu2 = 3.0;" & vbCrLf
        ' Each edge length is the sum of its two control-polygon legs divided by 1.05.
        tcs_source += "float len02 = (distance(s2_0,s2_1)+distance(s2_1,s2_2))/1.05;" & vbCrLf
        tcs_source += "float len24 = (distance(s2_2,s2_3)+distance(s2_3,s2_4))/1.05;" & vbCrLf
        tcs_source += "float len40 = (distance(s2_4,s2_5)+distance(s2_5,s2_0))/1.05;" & vbCrLf
        ' The thresholds are checked in rising order and the last true one wins: above 0.15 gives
        ' 6, above 0.3 gives 12, above 1.0 gives 20, and otherwise 3 stays. For example, a length
        ' of 0.5 ends at 12.
        tcs_source += "if (len02>0.15) bunkatu1=6.0;" & vbCrLf
        tcs_source += "if (len02>0.3)  bunkatu1=12.0;" & vbCrLf
        tcs_source += "if (len02>1.0)  bunkatu1=20.0;" & vbCrLf
        tcs_source += "if (len24>0.15) bunkatu2=6.0;" & vbCrLf
        tcs_source += "if (len24>0.3)  bunkatu2=12.0;" & vbCrLf
        tcs_source += "if (len24>1.0)  bunkatu2=20.0;" & vbCrLf
        tcs_source += "if (len40>0.15) bunkatu0=6.0;" & vbCrLf
        tcs_source += "if (len40>0.3)  bunkatu0=12.0;" & vbCrLf
        tcs_source += "if (len40>1.0)  bunkatu0=20.0;" & vbCrLf

        ' Outer levels follow the quads edges. Level 0 is u = 0 (points 0-5-4, sized by len40),
        ' level 1 is v = 0 (points 0-1-2, by len02) and level 2 is u = 1 (points 2-3-4, by len24).
        ' Level 3 is v = 1, which collapses onto point 4 and gets a fixed 2.
        tcs_source += "gl_TessLevelOuter[0] =bunkatu0;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[1] =bunkatu1;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[2] =bunkatu2;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[3] =2.0;" & vbCrLf

        ' The inner level is a fixed 5 in both directions, whatever the patch size.
        tcs_source += "gl_TessLevelInner[0] = 5.0;" & vbCrLf
        tcs_source += "gl_TessLevelInner[1] = 5.0;" & vbCrLf
        tcs_source += "}" & vbCrLf
        tcs_source += "}" & vbCrLf


        tes_source += "#version 400" & vbCrLf
        tes_source += "layout(quads, equal_spacing, cw) in;" & vbCrLf
        tes_source += "uniform mat4 world;" & vbCrLf
        tes_source += "uniform mat4 viewProjection;" & vbCrLf
        tes_source += "in vec4 id2[];" & vbCrLf
        tes_source += "out vec4 id3;" & vbCrLf
        tes_source += "in vec4 pt2[];" & vbCrLf
        tes_source += "out vec4 pt3;" & vbCrLf
        tes_source += "in float pt_22[];" & vbCrLf
        tes_source += "out float pt_23;" & vbCrLf
        tes_source += "out vec2 vuv;" & vbCrLf
        tes_source += "out vec3 normal;" & vbCrLf
        tes_source += "out vec3 z3d;" & vbCrLf

        ' pos is a global array that main fills before calling evaluate_patch, which reads it
        ' instead of taking the points as arguments.
        tes_source += "vec4 pos[6];" & vbCrLf

        ' Quadratic Bézier by repeated mix; at t = 0.5 the result is 0.25A + 0.5B + 0.25C, so B
        ' pulls the curve without lying on it.
        tes_source += "vec4 quadratic_bez(vec4 A, vec4 B, vec4 C, float t) {" & vbCrLf
        tes_source += "vec4 D = mix(A  ,B , t);" & vbCrLf
        tes_source += "vec4 E = mix(B , C , t);" & vbCrLf
        tes_source += "return mix(D , E , t);" & vbCrLf
        tes_source += "}" & vbCrLf

        tes_source += "vec4 evaluate_patch(vec2 at) {" & vbCrLf
        tes_source += "vec4 P[3];" & vbCrLf

        ' The inner control point is the midpoint of the shorter cross diagonal: if 1-4 is longer
        ' than 3-5, the midpoint of 3 and 5 is used, otherwise that of 1 and 4. With |1-4| = 2 and
        ' |3-5| = 1.5, the midpoint of 3 and 5 is taken.
        tes_source += "float len15 = abs(distance(pos[1] , pos[4] ));" & vbCrLf
        tes_source += "float len37 = abs(distance(pos[3] , pos[5] ));" & vbCrLf
        tes_source += "vec4 mid15 = mix(pos[1] , pos[4] , 0.5);" & vbCrLf
        tes_source += "vec4 mid37 = mix(pos[3] , pos[5] , 0.5);" & vbCrLf
        tes_source += "vec4 mid345;" & vbCrLf
        tes_source += "if (len15 > len37) {" & vbCrLf
        tes_source += "mid345 = mid37;" & vbCrLf
        tes_source += "} else {" & vbCrLf
        tes_source += "mid345 = mid15;" & vbCrLf
        tes_source += "}" & vbCrLf

        ' First a curve along u through row 0-1-2 and one through row 5-mid-3, then a curve along
        ' v from the first through the second to point 4. At v = 1 every u gives pos[4], which
        ' turns the quad domain into a triangle.
        tes_source += "P[0] = quadratic_bez(pos[0] ,pos[1], pos[2], at.x);" & vbCrLf
        tes_source += "P[1] = quadratic_bez(pos[5] ,mid345, pos[3], at.x);" & vbCrLf
        tes_source += "return quadratic_bez(P[0] , P[1] , pos[4] ,at.y);" & vbCrLf
        tes_source += "}" & vbCrLf
        tes_source += "void main(){" & vbCrLf
        tes_source += "id3 = id2[0];" & vbCrLf
        tes_source += "pt3 = pt2[0];" & vbCrLf
        tes_source += "pt_23 = pt_22[0];" & vbCrLf
        tes_source += "float u = gl_TessCoord.x;" & vbCrLf
        tes_source += "float v = gl_TessCoord.y;" & vbCrLf

        ' u is mirrored, so vuv.x is 1 along the edge through points 0-5-4 and 0 along the edge
        ' 2-3-4.
        tes_source += "vuv = vec2(1-u,v);" & vbCrLf
        ' pos must be filled before the first evaluate_patch call below; calling it earlier would
        ' read unset values.
        tes_source += "pos[0] = gl_in[0].gl_Position;" & vbCrLf
        tes_source += "pos[1] = gl_in[1].gl_Position;" & vbCrLf
        tes_source += "pos[2] = gl_in[2].gl_Position;" & vbCrLf
        tes_source += "pos[3] = gl_in[3].gl_Position;" & vbCrLf
        tes_source += "pos[4] = gl_in[4].gl_Position;" & vbCrLf
        tes_source += "pos[5] = gl_in[5].gl_Position;" & vbCrLf

        tes_source += "vec4 p1 = evaluate_patch(gl_TessCoord.xy);" & vbCrLf
        tes_source += "gl_Position = world * viewProjection * p1;" & vbCrLf

        ' Same finite-difference normal as the sphere program, evaluated 0.001 along u and along v
        ' from the current point.
        tes_source += "vec4 p2 = ( evaluate_patch(gl_TessCoord.xy + vec2(0.001,0)));" & vbCrLf
        tes_source += "vec4 p3 = ( evaluate_patch(gl_TessCoord.xy + vec2(0,0.001)));" & vbCrLf
        tes_source += "vec3 ve1 = p2.xyz - p1.xyz;" & vbCrLf
        tes_source += "vec3 ve2 = p3.xyz - p1.xyz;" & vbCrLf
        tes_source += "normal = normalize(cross(ve1,ve2));" & vbCrLf
        ' The untransformed surface position, used for the overlay box test as in
        ' InitShader_三四角形1.
        tes_source += "z3d = vec3(p1.xyz);" & vbCrLf
        tes_source += "}" & vbCrLf
        tes_source += "" & vbCrLf


        g_source = ""

        Frag_source = "#version 400" & vbCrLf
        Frag_source += "uniform sampler2D pict00;" & vbCrLf
        Frag_source += "uniform sampler2D tex0;" & vbCrLf

        Frag_source += "uniform float IsUseKaotouei;" & vbCrLf
        Frag_source += "uniform vec3 brushcolor;" & vbCrLf
        Frag_source += "uniform vec3 LightPosition;" & vbCrLf
        Frag_source += "uniform vec3 HighLightColor;" & vbCrLf
        Frag_source += "uniform float P_uramen;" & vbCrLf
        Frag_source += "uniform float IsHighlightOn;" & vbCrLf
        Frag_source += "uniform vec4 pict2d_wh;" & vbCrLf
        Frag_source += "in vec4 id3;" & vbCrLf
        Frag_source += "in vec4 pt3;" & vbCrLf
        Frag_source += "in float pt_23;" & vbCrLf
        Frag_source += "in vec3 normal;" & vbCrLf
        Frag_source += "in vec2 vuv;" & vbCrLf
        Frag_source += "in vec3 z3d;" & vbCrLf

        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        Frag_source += "vec4 f1=vec4(vec3(id3.xyz),1.0);" & vbCrLf
        ' The flat id colour needs both a negative id3.w and a pt3.y above -1; with pt3.y at -1 or
        ' below, a negative-w patch falls through to the normal shading.
        Frag_source += "if (id3.w<0 && (pt3.y) > -1.0) {FragColor= f1; return;}" & vbCrLf
        Frag_source += "vec4 gl1;" & vbCrLf
        Frag_source += "float x11;" & vbCrLf
        Frag_source += "float y11;" & vbCrLf
        Frag_source += "while (true){" & vbCrLf
        ' A negative pt3.y means no texture: the id colour is the base, and hits are lightened 40%
        ' toward white as in InitShader_三四角形1.
        Frag_source += "if (pt3.y < 0) {" & vbCrLf
        Frag_source += "gl1=f1;" & vbCrLf

        Frag_source += "if (id3.w>0) { FragColor= mix(gl1,vec4(1.0, 1.0, 1.0, 1.0),0.4); return;} else break;}" & vbCrLf

        ' pt3.x is converted from degrees, and pt3.y and pt3.z divide the coordinates: a value of
        ' 2 halves the coordinate range around the centre, so the image appears twice as large.
        Frag_source += "float kakudo = radians(pt3.x);" & vbCrLf
        Frag_source += "float bailv_x =1/pt3.y;" & vbCrLf
        Frag_source += "float bailv_y =1/pt3.z;" & vbCrLf

        Frag_source += "float x3 = vuv.x ;" & vbCrLf
        Frag_source += "float y3 = vuv.y;" & vbCrLf
        ' mix(x3, 0, y3) equals x3*(1 - y3), squeezing u toward 0 as v nears the apex at point 4;
        ' x3 = 0.8 at y3 = 0.5 becomes 0.4.
        Frag_source += "x3 =mix(x3,0,y3);" & vbCrLf

        ' With vuv (0.5, 0.5), pt3 (0, 1, 1, 0) and pt_23 0: x3 = 0.25, x1 = -0.2, y1 = 0.4, no
        ' rotation, x2 = 0.4, y2 = 0.7, then xx0 = 0.4 and yy0 = 0.5. The shear adds 0.15, so
        ' pict00 is sampled at (0.55, 0.5).
        Frag_source += "float x1 = 2*(x3-0.35) * bailv_x;" & vbCrLf
        Frag_source += "float y1 = 2*(y3-0.3) * bailv_y;" & vbCrLf
        Frag_source += "float sin_0 = sin(kakudo);" & vbCrLf
        Frag_source += "float cos_0 = cos(kakudo);" & vbCrLf
        ' Rotates (x1, y1) counter-clockwise by kakudo, then the next two lines map -1..1 back to
        ' 0..1.
        Frag_source += "float x2 = x1 * cos_0 - y1 * sin_0;" & vbCrLf
        Frag_source += "float y2 = x1 * sin_0 + y1 * cos_0;" & vbCrLf
        Frag_source += "x2 = x2/2 + 0.5;" & vbCrLf
        Frag_source += "y2 = y2/2 + 0.5;" & vbCrLf

        Frag_source += "float xx0 =x2 - pt3.w;" & vbCrLf
        Frag_source += "float yy0 =y2 - pt_23-0.2;" & vbCrLf
        ' Shear: u moves by 0.3 times the final v, so the image leans across the triangle instead
        ' of sitting square.
        Frag_source += "xx0+=yy0*0.3;" & vbCrLf
        Frag_source += "gl1 = texture2D(pict00, vec2(xx0 , yy0));" & vbCrLf

        Frag_source += "if (id3.w>0) { FragColor= mix(f1,gl1,0.4); return;}" & vbCrLf

        Frag_source += "break;}" & vbCrLf

        Frag_source += "vec4 gl2=vec4(0,0,0,0);" & vbCrLf

        Frag_source += "bool fg01=false;" & vbCrLf
        Frag_source += "float dot1= dot(normalize(brushcolor),normalize(f1.xyz));" & vbCrLf
        ' Same brush match as in InitShader_三四角形1, with a negative pt3.y standing in for the
        ' untextured test.
        Frag_source += "if ( (pt3.y < 0)  && (dot1>0.999995) && abs(brushcolor.r -f1.x)<0.003 ) {fg01=true;}" & vbCrLf
        Frag_source += "if ((pt3.y >= 0) && ( IsUseKaotouei ==1.0)) {fg01=true;}" & vbCrLf
        Frag_source += "if ((fg01==true || IsUseKaotouei > 1 ) && z3d.z < pict2d_wh.x && z3d.z > pict2d_wh.y && z3d.y > pict2d_wh.z && z3d.y < pict2d_wh.w) { " & vbCrLf
        Frag_source += "x11=smoothstep(pict2d_wh.x,pict2d_wh.y,z3d.z);" & vbCrLf
        Frag_source += "y11=smoothstep(pict2d_wh.z,pict2d_wh.w,z3d.y);" & vbCrLf

        Frag_source += "gl2=texture2D(tex0, vec2(x11, 1.0-y11 ));" & vbCrLf
        Frag_source += "}" & vbCrLf

        Frag_source += "gl1=mix(gl1,gl2,gl2.a);" & vbCrLf
        ' Here the red tint goes to front-facing fragments and the highlight below to back-facing
        ' ones, using the normal without negation, the reverse of InitShader_三四角形1. Which side
        ' counts as front follows the cw winding declared in the evaluation stage.
        Frag_source += "if (P_uramen > 0 && gl_FrontFacing == true ) { gl1= mix(vec4(1.0,0.0,0.0,1.0),gl1,0.5);}" & vbCrLf
        Frag_source += "vec3 light = normalize(LightPosition);"
        Frag_source += "float l1 =dot(normal , light);" & vbCrLf
        Frag_source += "l1 = clamp(l1, 0, 1);" & vbCrLf
        Frag_source += "if (IsHighlightOn >0 && gl_FrontFacing == false && l1 > 0.8) {" & vbCrLf
        Frag_source += "FragColor = gl1 + vec4(HighLightColor/2,1.0);" & vbCrLf
        Frag_source += "} else FragColor =gl1;" & vbCrLf
        Frag_source += "}" & vbCrLf
        Frag_source += "" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If

        Return GP.shaderProg

    End Function

    ''' <summary>
    ''' Builds a tessellated curved quadrilateral from eight control points around the patch:
    ''' corners 0, 2, 4 and 6 with edge points 1, 3, 5 and 7, evaluated as a biquadratic Bézier
    ''' whose centre point comes from the shorter diagonal. Levels and shading match Initshader_tri,
    ''' except for a centred texture mapping without the squeeze, shear and extra vertical offset.
    ''' </summary>
    Public Shared Function Initshader_rect(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""

        Vert_source = "#version 400" & vbCrLf
        Vert_source += "in vec3 position;" & vbCrLf
        Vert_source += "in vec4 id;" & vbCrLf
        Vert_source += "out vec4 id1;" & vbCrLf
        Vert_source += "in vec4 pt;" & vbCrLf
        Vert_source += "out vec4 pt1;" & vbCrLf
        Vert_source += "in float pt_2;" & vbCrLf
        Vert_source += "out float pt_21;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        Vert_source += "id1=id;" & vbCrLf
        Vert_source += "pt1=pt;" & vbCrLf
        Vert_source += "pt_21=pt_2;" & vbCrLf
        Vert_source += "gl_Position = vec4(position, 1.0);" & vbCrLf
        Vert_source += "}" & vbCrLf

        tcs_source += "#version 400" & vbCrLf
        ' Eight output control points, one per invocation; only invocation 0 computes the levels,
        ' from all eight projected points.
        tcs_source += "layout(vertices=8) out;" & vbCrLf
        tcs_source += "uniform mat4 world;" & vbCrLf
        tcs_source += "uniform mat4 viewProjection;" & vbCrLf

        tcs_source += "in vec4 id1[];" & vbCrLf
        tcs_source += "out vec4 id2[];" & vbCrLf
        tcs_source += "in vec4 pt1[];" & vbCrLf
        tcs_source += "out vec4 pt2[];" & vbCrLf
        tcs_source += "in float pt_21[];" & vbCrLf
        tcs_source += "out float pt_22[];" & vbCrLf

        tcs_source += "void main(){" & vbCrLf
        tcs_source += "gl_out[gl_InvocationID].gl_Position = gl_in[gl_InvocationID].gl_Position;" & vbCrLf
        tcs_source += "id2[gl_InvocationID] = id1[gl_InvocationID];" & vbCrLf
        tcs_source += "pt2[gl_InvocationID] = pt1[gl_InvocationID];" & vbCrLf
        tcs_source += "pt_22[gl_InvocationID] = pt_21[gl_InvocationID];" & vbCrLf

        tcs_source += "if (gl_InvocationID==0) {" & vbCrLf
        tcs_source += "vec4 s2_0 = world * viewProjection * gl_in[0].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_1 = world * viewProjection * gl_in[1].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_2 = world * viewProjection * gl_in[2].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_3 = world * viewProjection * gl_in[3].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_4 = world * viewProjection * gl_in[4].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_5 = world * viewProjection * gl_in[5].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_6 = world * viewProjection * gl_in[6].gl_Position;" & vbCrLf
        tcs_source += "vec4 s2_7 = world * viewProjection * gl_in[7].gl_Position;" & vbCrLf

        tcs_source += "float bunkatu0 = 3.0;" & vbCrLf
        tcs_source += "float bunkatu1 = 3.0;" & vbCrLf
        tcs_source += "float bunkatu2 = 3.0;" & vbCrLf
        tcs_source += "float bunkatu3 = 3.0;" & vbCrLf
        tcs_source += "float len02 = (distance(s2_0,s2_1)+distance(s2_1,s2_2))/1.05;" & vbCrLf
        tcs_source += "float len24 = (distance(s2_2,s2_3)+distance(s2_3,s2_4))/1.05;" & vbCrLf
        tcs_source += "float len46 = (distance(s2_4,s2_5)+distance(s2_5,s2_6))/1.05;" & vbCrLf
        tcs_source += "float len60 = (distance(s2_6,s2_7)+distance(s2_7,s2_0))/1.05;" & vbCrLf
        tcs_source += "if (len02>0.15) bunkatu1=6.0;" & vbCrLf
        tcs_source += "if (len02>0.3)  bunkatu1=12.0;" & vbCrLf
        tcs_source += "if (len02>1.0)  bunkatu1=20.0;" & vbCrLf
        tcs_source += "if (len24>0.15) bunkatu2=6.0;" & vbCrLf
        tcs_source += "if (len24>0.3)  bunkatu2=12.0;" & vbCrLf
        tcs_source += "if (len24>1.0)  bunkatu2=20.0;" & vbCrLf
        tcs_source += "if (len46>0.15) bunkatu3=6.0;" & vbCrLf
        tcs_source += "if (len46>0.3)  bunkatu3=12.0;" & vbCrLf
        tcs_source += "if (len46>1.0)  bunkatu3=20.0;" & vbCrLf
        tcs_source += "if (len60>0.15) bunkatu0=6.0;" & vbCrLf
        tcs_source += "if (len60>0.3)  bunkatu0=12.0;" & vbCrLf
        tcs_source += "if (len60>1.0)  bunkatu0=20.0;" & vbCrLf
        ' Edge mapping: level 0 is u = 0 (points 0-7-6, by len60), level 1 is v = 0 (points 0-1-2,
        ' by len02), level 2 is u = 1 (points 2-3-4, by len24) and level 3 is v = 1 (points 6-5-4,
        ' by len46). Each uses the 3, 6, 12 and 20 steps of Initshader_tri.
        tcs_source += "gl_TessLevelOuter[0] = bunkatu0;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[1] = bunkatu1;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[2] = bunkatu2;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[3] = bunkatu3;" & vbCrLf

        tcs_source += "gl_TessLevelInner[0] = 5.0;" & vbCrLf
        tcs_source += "gl_TessLevelInner[1] = 5.0;" & vbCrLf
        tcs_source += "}" & vbCrLf
        tcs_source += "}" & vbCrLf

        tes_source += "#version 400" & vbCrLf
        tes_source += "layout(quads, equal_spacing, cw) in;" & vbCrLf
        tes_source += "uniform mat4 world;" & vbCrLf
        tes_source += "uniform mat4 viewProjection;" & vbCrLf
        tes_source += "in vec4 id2[];" & vbCrLf
        tes_source += "out vec4 id3;" & vbCrLf
        tes_source += "in vec4 pt2[];" & vbCrLf
        tes_source += "out vec4 pt3;" & vbCrLf
        tes_source += "in float pt_22[];" & vbCrLf
        tes_source += "out float pt_23;" & vbCrLf
        tes_source += "out vec2 vuv;" & vbCrLf
        tes_source += "out vec3 normal;" & vbCrLf
        tes_source += "out vec3 z3d;" & vbCrLf

        tes_source += "vec4 pos[8];" & vbCrLf

        tes_source += "vec4 quadratic_bez(vec4 A, vec4 B, vec4 C, float t) {" & vbCrLf
        tes_source += "vec4 D = mix(A  ,B , t);" & vbCrLf
        tes_source += "vec4 E = mix(B , C , t);" & vbCrLf
        tes_source += "return mix(D , E , t);" & vbCrLf
        tes_source += "}" & vbCrLf

        tes_source += "vec4 evaluate_patch(vec2 at) {" & vbCrLf
        tes_source += "vec4 P[3];" & vbCrLf

        ' The centre control point is the midpoint of the shorter diagonal: when 1-5 is longer
        ' than 3-7, the midpoint of 3 and 7 is used, otherwise that of 1 and 5.
        tes_source += "float len15 = abs(distance(pos[1] , pos[5] ));" & vbCrLf
        tes_source += "float len37 = abs(distance(pos[3] , pos[7] ));" & vbCrLf
        tes_source += "vec4 mid15 = mix(pos[1] , pos[5] , 0.5);" & vbCrLf
        tes_source += "vec4 mid37 = mix(pos[3] , pos[7] , 0.5);" & vbCrLf
        tes_source += "vec4 mid345;" & vbCrLf
        tes_source += "if (len15 > len37) {" & vbCrLf
        tes_source += "mid345 = mid37;" & vbCrLf
        tes_source += "} else {" & vbCrLf
        tes_source += "mid345 = mid15;" & vbCrLf
        tes_source += "}" & vbCrLf

        ' Three rows along u (0-1-2, 7-centre-3 and 6-5-4) are combined along v. For a flat square
        ' with corners (0,0), (2,0), (2,2), (0,2) and edge points at the edge centres, u = 0.5
        ' gives rows (1,0), (1,1) and (1,2), and v = 0.5 gives the surface point (1,1).
        tes_source += "P[0] = quadratic_bez(pos[0] ,pos[1], pos[2], at.x);" & vbCrLf
        tes_source += "P[1] = quadratic_bez(pos[7] ,mid345, pos[3], at.x);" & vbCrLf
        tes_source += "P[2] = quadratic_bez(pos[6] ,pos[5], pos[4], at.x);" & vbCrLf
        tes_source += "return quadratic_bez(P[0]  , P[1]  , P[2]  ,at.y);" & vbCrLf
        tes_source += "}" & vbCrLf
        tes_source += "void main(){" & vbCrLf
        tes_source += "id3 = id2[0];" & vbCrLf
        tes_source += "pt3 = pt2[0];" & vbCrLf
        tes_source += "pt_23 = pt_22[0];" & vbCrLf
        tes_source += "float u = gl_TessCoord.x;" & vbCrLf
        tes_source += "float v = gl_TessCoord.y;" & vbCrLf

        tes_source += "vuv = vec2(1-u,v);" & vbCrLf
        tes_source += "pos[0] = gl_in[0].gl_Position;" & vbCrLf
        tes_source += "pos[1] = gl_in[1].gl_Position;" & vbCrLf
        tes_source += "pos[2] = gl_in[2].gl_Position;" & vbCrLf
        tes_source += "pos[3] = gl_in[3].gl_Position;" & vbCrLf
        tes_source += "pos[4] = gl_in[4].gl_Position;" & vbCrLf
        tes_source += "pos[5] = gl_in[5].gl_Position;" & vbCrLf
        tes_source += "pos[6] = gl_in[6].gl_Position;" & vbCrLf
        tes_source += "pos[7] = gl_in[7].gl_Position;" & vbCrLf
        tes_source += "vec4 p1 = evaluate_patch(gl_TessCoord.xy);" & vbCrLf
        tes_source += "gl_Position = world * viewProjection * p1;" & vbCrLf
        tes_source += "vec4 p2 = ( evaluate_patch(gl_TessCoord.xy + vec2(0.001,0)));" & vbCrLf
        tes_source += "vec4 p3 = ( evaluate_patch(gl_TessCoord.xy + vec2(0,0.001)));" & vbCrLf
        tes_source += "vec3 ve1 = p2.xyz - p1.xyz;" & vbCrLf
        tes_source += "vec3 ve2 = p3.xyz - p1.xyz;" & vbCrLf
        tes_source += "normal = normalize(cross(ve1,ve2));" & vbCrLf
        tes_source += "z3d = vec3(p1.xyz);" & vbCrLf
        tes_source += "}" & vbCrLf
        tes_source += "" & vbCrLf
        g_source = ""

        Frag_source = "#version 400" & vbCrLf
        Frag_source += "uniform sampler2D pict00;" & vbCrLf
        Frag_source += "uniform sampler2D tex0;" & vbCrLf
        Frag_source += "uniform float IsUseKaotouei;" & vbCrLf
        Frag_source += "uniform vec3 brushcolor;" & vbCrLf
        Frag_source += "uniform vec3 LightPosition;" & vbCrLf
        Frag_source += "uniform float P_uramen;" & vbCrLf
        Frag_source += "uniform float IsHighlightOn;" & vbCrLf
        Frag_source += "uniform vec3 HighLightColor;" & vbCrLf
        Frag_source += "uniform vec4 pict2d_wh;" & vbCrLf
        Frag_source += "in vec4 id3;" & vbCrLf
        Frag_source += "in vec4 pt3;" & vbCrLf
        Frag_source += "in float pt_23;" & vbCrLf
        Frag_source += "in vec3 normal;" & vbCrLf
        Frag_source += "in vec2 vuv;" & vbCrLf
        Frag_source += "in vec3 z3d;" & vbCrLf

        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        Frag_source += "vec4 f1=vec4(vec3(id3.xyz),1.0);" & vbCrLf
        Frag_source += "if (id3.w<0 && (pt3.y) > -1.0) {FragColor= f1; return;}" & vbCrLf
        Frag_source += "vec4 gl1;" & vbCrLf
        Frag_source += "float x11;" & vbCrLf
        Frag_source += "float y11;" & vbCrLf
        Frag_source += "while (true){" & vbCrLf
        Frag_source += "if (pt3.y < 0) {" & vbCrLf
        Frag_source += "gl1=f1;" & vbCrLf
        Frag_source += "if (id3.w>0) { FragColor= mix(gl1,vec4(1.0, 1.0, 1.0, 1.0),0.4); return;} else break;}" & vbCrLf
        Frag_source += "float x2;" & vbCrLf
        Frag_source += "float y2;" & vbCrLf
        Frag_source += "float kakudo = radians(pt3.x);" & vbCrLf
        Frag_source += "float bailv_x =1/pt3.y;" & vbCrLf
        Frag_source += "float bailv_y =1/pt3.z;" & vbCrLf
        ' Centred mapping: vuv is shifted by 0.5, scaled by 2/pt3.y and 2/pt3.z, rotated, mapped
        ' back to 0..1 and offset. With vuv (0.75, 0.5), pt3 (90, 2, 1, 0) and pt_23 0: x1 = 0.25
        ' and y1 = 0, a 90-degree turn gives about (0, 0.25), and pict00 is sampled at (0.5,
        ' 0.625).
        Frag_source += "float x1 = 2*(vuv.x-0.5) * bailv_x;" & vbCrLf
        Frag_source += "float y1 = 2*(vuv.y-0.5) * bailv_y;" & vbCrLf
        Frag_source += "float sin_0 = sin(kakudo);" & vbCrLf
        Frag_source += "float cos_0 = cos(kakudo);" & vbCrLf
        Frag_source += "x2 = x1 * cos_0 - y1 * sin_0;" & vbCrLf
        Frag_source += "y2 = x1 * sin_0 + y1 * cos_0;" & vbCrLf
        Frag_source += " x2 = x2/2 + 0.5;" & vbCrLf
        Frag_source += " y2 = y2/2 + 0.5;" & vbCrLf


        ' pt3.w is added here but subtracted in Initshader_tri, so the same offset moves the
        ' texture in opposite directions on the two patch types.
        Frag_source += "float xx0 =x2 + pt3.w;" & vbCrLf
        Frag_source += "float yy0 =y2 - pt_23;" & vbCrLf
        Frag_source += "gl1 = texture2D(pict00, vec2(xx0 , yy0 ));" & vbCrLf

        Frag_source += "if (id3.w>0) { FragColor= mix(f1,gl1,0.4); return;}" & vbCrLf

        Frag_source += "break;}" & vbCrLf

        Frag_source += "vec4 gl2=vec4(0,0,0,0);" & vbCrLf

        Frag_source += "bool fg01=false;" & vbCrLf
        Frag_source += "float dot1= dot(normalize(brushcolor),normalize(f1.xyz));" & vbCrLf
        Frag_source += "if ( (pt3.y < 0)  && (dot1>0.999995) && abs(brushcolor.r -f1.x)<0.003 ) {fg01=true;}" & vbCrLf
        Frag_source += "if ((pt3.y >= 0) && ( IsUseKaotouei ==1.0)) {fg01=true;}" & vbCrLf
        Frag_source += "if ((fg01==true || IsUseKaotouei > 1 ) && z3d.z < pict2d_wh.x && z3d.z > pict2d_wh.y && z3d.y > pict2d_wh.z && z3d.y < pict2d_wh.w) { " & vbCrLf
        Frag_source += "x11=smoothstep(pict2d_wh.x,pict2d_wh.y,z3d.z);" & vbCrLf
        Frag_source += "y11=smoothstep(pict2d_wh.z,pict2d_wh.w,z3d.y);" & vbCrLf

        Frag_source += "gl2=texture2D(tex0, vec2(x11, 1.0-y11 ));" & vbCrLf
        Frag_source += "}" & vbCrLf

        Frag_source += "gl1=mix(gl1,gl2,gl2.a);" & vbCrLf
        ' Same facing rules as Initshader_tri: the red tint falls on front faces and the highlight
        ' on back faces.
        Frag_source += "if (P_uramen > 0 && gl_FrontFacing == true ) { gl1= mix(vec4(1.0,0.0,0.0,1.0),gl1,0.5);}" & vbCrLf
        Frag_source += "vec3 light = normalize(LightPosition);"
        Frag_source += "float l1 =dot(normal , light);" & vbCrLf
        Frag_source += "l1 = clamp(l1, 0, 1);" & vbCrLf
        Frag_source += "if (IsHighlightOn >0 && gl_FrontFacing == false && l1 > 0.8) {" & vbCrLf
        Frag_source += "FragColor = gl1 + vec4(HighLightColor/2,1.0);" & vbCrLf
        Frag_source += "} else FragColor =gl1;" & vbCrLf
        Frag_source += "}" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If

        Return GP.shaderProg

    End Function

    ''' <summary>
    ''' Builds a program for dashed 3D lines with per-vertex colour; the dash phase comes from a
    ''' clip-space distance between each vertex and a second point it carries.
    ''' </summary>
    Public Shared Function InitShader_直線破線3d(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""

        Vert_source = "#version 400 core" & vbCrLf
        Vert_source += "uniform mat4 world;" & vbCrLf
        Vert_source += "uniform mat4 viewProjection;" & vbCrLf
        Vert_source += "in vec3 position;" & vbCrLf
        Vert_source += "in vec3 position2;" & vbCrLf
        Vert_source += "in vec4 color;" & vbCrLf
        Vert_source += "out vec4 color2;" & vbCrLf
        Vert_source += "out float leng;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        Vert_source += "gl_Position = world * viewProjection * vec4(position, 1.0);" & vbCrLf
        ' The distance is taken between the two transformed points as full vec4s, so it includes w
        ' and depth and changes with the view, unlike the model-space distance in
        ' InitShader_Line破線.
        Vert_source += "leng=distance(gl_Position  , world * viewProjection * vec4(position2,1.0));" & vbCrLf
        Vert_source += "color2=color;" & vbCrLf
        Vert_source += "}" & vbCrLf

        Frag_source = "#version 400 core" & vbCrLf
        Frag_source += "in float leng;" & vbCrLf
        Frag_source += "in vec4 color2;" & vbCrLf
        Frag_source += "out vec4 FragColor;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        ' This is the opposite phase to InitShader_Line破線: fragments whose leng*100 mod 4 is below
        ' 2 are discarded and the rest drawn, so 0.013 (1.3) is dropped and 0.025 (2.5) is kept.
        Frag_source += "if (mod(leng*100 , 4)<2) discard;" & vbCrLf
        Frag_source += "FragColor = color2;" & vbCrLf
        Frag_source += "}" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If
        Return GP.shaderProg

    End Function

    ''' <summary>
    ''' Builds a program that draws a quadratic Bézier from three control points per patch using
    ''' isoline tessellation. The segment count follows the projected size, with optional dashing
    ''' and an optional screen-space texture.
    ''' </summary>
    Public Shared Function InitShader_Tess曲線(ByVal st As String) As Integer

        Dim Vert_source As String = ""
        Dim Frag_source As String = ""
        Dim tcs_source As String = ""
        Dim tes_source As String = ""
        Dim g_source As String = ""

        Vert_source = "#version 400" & vbCrLf
        Vert_source += "in vec3 position;" & vbCrLf
        ' color is only a vec2 per control point; the evaluation stage builds one RGBA value from
        ' the three points' x values and the first point's y.
        Vert_source += "in vec2 color;" & vbCrLf
        Vert_source += "out vec2 vertex_color1;" & vbCrLf
        Vert_source += "void main(void) {" & vbCrLf
        Vert_source += "gl_Position = vec4(position, 1.0);" & vbCrLf
        Vert_source += "vertex_color1 = color;" & vbCrLf
        Vert_source += "}" & vbCrLf

        tcs_source += "#version 400" & vbCrLf
        ' Three output control points: start, middle control and end; only invocation 0 computes
        ' the levels.
        tcs_source += "layout(vertices=3) out;" & vbCrLf
        tcs_source += "in vec2 vertex_color1[];" & vbCrLf
        tcs_source += "out vec2 vertex_color2[];" & vbCrLf
        tcs_source += "out float leng[];" & vbCrLf
        tcs_source += "uniform mat4 world;" & vbCrLf
        tcs_source += "uniform mat4 viewProjection;" & vbCrLf
        tcs_source += "uniform float TessTCS_p1;" & vbCrLf
        tcs_source += "uniform float DotLine;" & vbCrLf
        tcs_source += "void main(){" & vbCrLf
        tcs_source += "gl_out[gl_InvocationID].gl_Position = gl_in[gl_InvocationID].gl_Position;" & vbCrLf
        tcs_source += "vertex_color2[gl_InvocationID] = vertex_color1[gl_InvocationID];" & vbCrLf
        tcs_source += "if (gl_InvocationID==0) {" & vbCrLf
        tcs_source += "vec4 p_qp = world * viewProjection * gl_in[0].gl_Position;" & vbCrLf
        tcs_source += "vec4 p_chu =world * viewProjection * gl_in[1].gl_Position;" & vbCrLf
        tcs_source += "vec4 p_zp = world * viewProjection * gl_in[2].gl_Position;" & vbCrLf
        ' Same sizing rule as the surface programs: the two projected legs are summed and divided
        ' by 1.05, giving 3, 6, 12 or 20 segments at the thresholds 0.15, 0.3 and 1.0.
        tcs_source += "float leng1=(distance(p_qp,p_chu)+distance(p_chu,p_zp))/1.05;" & vbCrLf
        tcs_source += "float bunkatu =3.0;" & vbCrLf
        tcs_source += "if (leng1 >0.15 )  bunkatu=6.0;" & vbCrLf
        tcs_source += "if (leng1 >0.3 )  bunkatu=12.0;" & vbCrLf
        tcs_source += "if (leng1 >1.0 )  bunkatu=20.0;" & vbCrLf

        ' Written only by invocation 0 into output 0, the only element the evaluation stage reads,
        ' and only when DotLine is positive. The fragment stage uses it under the same DotLine
        ' test, and a uniform name has one value across all stages of a program.
        tcs_source += "if (DotLine >0 ) {" & vbCrLf
        tcs_source += "leng[gl_InvocationID] =leng1;" & vbCrLf
        tcs_source += "}" & vbCrLf
        ' For isolines, outer level 0 is the number of lines and level 1 the segments along each.
        ' A nonzero TessTCS_p1 gives one line cut into bunkatu segments, the curve itself. A value
        ' of 0 gives bunkatu one-segment lines, and since only gl_TessCoord.x is read, they all
        ' lie on the chord from point 0 to point 2.
        tcs_source += "if (TessTCS_p1 ==0) {" & vbCrLf
        tcs_source += "gl_TessLevelOuter[0] = bunkatu;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[1] = 1.0;" & vbCrLf
        tcs_source += "} else {" & vbCrLf
        tcs_source += "gl_TessLevelOuter[0] = 1.0;" & vbCrLf
        tcs_source += "gl_TessLevelOuter[1] = bunkatu; }" & vbCrLf
        tcs_source += "}" & vbCrLf
        tcs_source += "}" & vbCrLf

        tes_source += "#version 400" & vbCrLf
        tes_source += "layout(isolines , equal_spacing) in;" & vbCrLf
        tes_source += "uniform mat4 world;" & vbCrLf
        tes_source += "uniform mat4 viewProjection;" & vbCrLf
        tes_source += "in vec2 vertex_color2[];" & vbCrLf
        tes_source += "out vec4 vertex_color3;" & vbCrLf
        tes_source += "in float leng[];" & vbCrLf
        tes_source += "out float leng2;" & vbCrLf
        tes_source += "out float Coordx;" & vbCrLf

        tes_source += "vec4 quadratic_bez(vec4 A, vec4 B, vec4 C, float t) {" & vbCrLf
        tes_source += "vec4 D = mix(A  ,B , t);" & vbCrLf
        tes_source += "vec4 E = mix(B , C , t);" & vbCrLf
        tes_source += "return mix(D , E , t);" & vbCrLf
        tes_source += "}" & vbCrLf
        tes_source += "void main(){" & vbCrLf
        ' RGBA is packed across the patch: red is point 0's x, green point 1's x, blue point 2's x
        ' and alpha point 0's y. Colours (1, 0.5), (0.2, 0) and (0, 0) give (1, 0.2, 0, 0.5).
        tes_source += "vertex_color3.x = vertex_color2[0].x;" & vbCrLf
        tes_source += "vertex_color3.y = vertex_color2[1].x;" & vbCrLf
        tes_source += "vertex_color3.z = vertex_color2[2].x;" & vbCrLf
        tes_source += "vertex_color3.w = vertex_color2[0].y;" & vbCrLf
        tes_source += "vec4 pos[3];" & vbCrLf
        tes_source += "pos[0] = gl_in[0].gl_Position;" & vbCrLf
        tes_source += "pos[1] = gl_in[1].gl_Position;" & vbCrLf
        tes_source += "pos[2] = gl_in[2].gl_Position;" & vbCrLf

        ' Only u is used: the curve passes through point 0 at u = 0 and point 2 at u = 1, and at u
        ' = 0.5 it is 0.25·p0 + 0.5·p1 + 0.25·p2.
        tes_source += "vec4 p1 = quadratic_bez( pos[0] ,pos[1] ,pos[2] ,gl_TessCoord.x);" & vbCrLf
        tes_source += "gl_Position = world * viewProjection * p1;" & vbCrLf
        tes_source += "leng2=leng[0];" & vbCrLf
        ' The position along the curve is passed on and interpolated between tessellated vertices
        ' for the dash test.
        tes_source += "Coordx=gl_TessCoord.x;" & vbCrLf
        tes_source += "}" & vbCrLf
        tes_source += "" & vbCrLf


        Frag_source = "#version 400" & vbCrLf
        Frag_source += "in vec4 vertex_color3;" & vbCrLf
        Frag_source += "uniform sampler2D texture0;" & vbCrLf
        Frag_source += "uniform float UseTexture;" & vbCrLf
        Frag_source += "uniform float DotLine;" & vbCrLf
        Frag_source += "in float leng2;" & vbCrLf
        Frag_source += "in float Coordx;" & vbCrLf
        Frag_source += "void main(void) {" & vbCrLf
        ' Any UseTexture above 0 replaces the colour with the screen-space pattern at
        ' gl_FragCoord/4 and skips dashing.
        Frag_source += " if (UseTexture > 0) {" & vbCrLf
        Frag_source += "vec4 gl1 = texture2D(texture0, gl_FragCoord.xy/4);" & vbCrLf
        Frag_source += "gl_FragColor = gl1; return;" & vbCrLf
        Frag_source += "}" & vbCrLf
        ' The dash phase is length times position along the curve, times 100. With leng2 = 0.5 the
        ' value is 50·Coordx, with a period of 0.08 in u: Coordx 0.03 gives 1.5 and is discarded,
        ' while 0.05 gives 2.5 and is drawn.
        Frag_source += "if (DotLine>0 && mod((leng2*100 * Coordx) , 4) <2) {discard;}" & vbCrLf
        ' Writes the built-in gl_FragColor, whereas the other programs here declare their own
        ' FragColor output.
        Frag_source += "gl_FragColor = vertex_color3;" & vbCrLf
        Frag_source += "}" & vbCrLf

        Dim No As Integer = MakeShader(Vert_source, Frag_source, tcs_source, tes_source, g_source, st)

        If No <> 0 Then
            GP.shaderProg = No
        End If

        Return GP.shaderProg

    End Function


    ''' <summary>
    ''' Compiles and links one program from up to five stage sources and returns its handle, or 0
    ''' when creating or linking the program fails. TCS and TES objects are created together
    ''' whenever any optional source is non-empty. The vertex, fragment and tessellation compile
    ''' logs are kept only on failure and printed only after a failed link, and シェーダー名 appears only
    ''' in the success message.
    ''' </summary>
    Public Shared Function MakeShader(ByVal Vert_source As String, ByVal Frag_source As String, ByVal tcs_source As String, ByVal tes_source As String, ByVal g_source As String, ByVal シェーダー名 As String) As Integer

        Dim ProgramLinkStatus As Integer

        Dim errStr As String = ""
        Dim SW_No_Tess As Boolean = False

        Dim tcs_error As String = ""
        Dim tes_error As String = ""
        Dim インフォログ As String = ""
        Dim fs_err_msg As String = ""

        ' With all three optional sources empty, the result is a plain vertex-fragment program;
        ' otherwise TCS and TES objects are created, plus a geometry object when g_source is
        ' given.
        If tcs_source = "" AndAlso tes_source = "" AndAlso g_source = "" Then SW_No_Tess = True

        Dim Vert As Integer = 0
        Vert = GL.CreateShader(ShaderType.VertexShader)

        Dim Frag As Integer = 0
        Frag = GL.CreateShader(ShaderType.FragmentShader)

        Dim tcs As Integer = 0
        Dim tes As Integer = 0
        Dim gs As Integer = 0

        If SW_No_Tess = False Then
            tcs = GL.CreateShader(ShaderType.TessControlShader)
            tes = GL.CreateShader(ShaderType.TessEvaluationShader)
            If g_source <> "" Then gs = GL.CreateShader(ShaderType.GeometryShader)
        End If

        GL.ShaderSource(Vert, Vert_source)
        GL.CompileShader(Vert)

        ' Index 0 receives the log length, 1 the compile status and 2 the shader type; only index
        ' 1 is tested, and GL reports success as 1.
        Dim vs_status(2) As Integer
        GL.GetShader(Vert, ShaderParameter.InfoLogLength, vs_status(0))
        GL.GetShader(Vert, ShaderParameter.CompileStatus, vs_status(1))
        GL.GetShader(Vert, ShaderParameter.ShaderType, vs_status(2))

        If vs_status(1) <> 1 Then
            インフォログ = GL.GetShaderInfoLog(Vert)
        End If


        GL.ShaderSource(Frag, Frag_source)
        GL.CompileShader(Frag)

        Dim fs_status(2) As Integer
        GL.GetShader(Frag, ShaderParameter.InfoLogLength, fs_status(0))
        GL.GetShader(Frag, ShaderParameter.CompileStatus, fs_status(1))
        GL.GetShader(Frag, ShaderParameter.ShaderType, fs_status(2))

        If fs_status(1) <> 1 Then
            fs_err_msg = GL.GetShaderInfoLog(Frag)
        End If

        ' Compiled only when source text is given; the object itself was created earlier according
        ' to SW_No_Tess.
        If tcs_source <> "" Then
            GL.ShaderSource(tcs, tcs_source)
            GL.CompileShader(tcs)
            Dim tcs_status(2) As Integer
            GL.GetShader(tcs, ShaderParameter.InfoLogLength, tcs_status(0))
            GL.GetShader(tcs, ShaderParameter.CompileStatus, tcs_status(1))
            GL.GetShader(tcs, ShaderParameter.ShaderType, tcs_status(2))
            If tcs_status(1) <> 1 Then
                tcs_error = GL.GetShaderInfoLog(tcs)
            End If
        End If

        If tes_source <> "" Then
            GL.ShaderSource(tes, tes_source)
            GL.CompileShader(tes)
            Dim tes_status(2) As Integer
            GL.GetShader(tes, ShaderParameter.InfoLogLength, tes_status(0))
            GL.GetShader(tes, ShaderParameter.CompileStatus, tes_status(1))
            GL.GetShader(tes, ShaderParameter.ShaderType, tes_status(2))
            If tes_status(1) <> 1 Then
                tes_error = GL.GetShaderInfoLog(tes)
            End If
        End If

        If SW_No_Tess = False Then

            ' The geometry compile status is not queried, so a failed geometry compile shows up
            ' only as a failed link.
            If g_source <> "" Then
                GL.ShaderSource(gs, g_source)
                GL.CompileShader(gs)
            End If

        End If

        Dim Prog As Integer

        ' If GL cannot create a program object, a message box reports that CreateProgram returned
        ' 0 and 0 is returned at once.
        Prog = GL.CreateProgram()
        If Prog = 0 Then
            MessageBox.Show("GL.CreateProgramで0が返された")
            Return 0
        End If


        ' DeleteShader right after AttachShader only flags each shader: GL keeps it while it is
        ' attached and frees it with the program, so no shader handles need tracking afterwards.
        GL.AttachShader(Prog, Vert)
        GL.DeleteShader(Vert)
        GL.AttachShader(Prog, Frag)
        GL.DeleteShader(Frag)

        If SW_No_Tess = False Then

            GL.AttachShader(Prog, tcs)
            GL.DeleteShader(tcs)
            GL.AttachShader(Prog, tes)
            GL.DeleteShader(tes)

            If g_source <> "" Then
                GL.AttachShader(Prog, gs)
                GL.DeleteShader(gs)
            End If

        End If


        ' The link status is the single success test here; a stage that failed to compile makes
        ' the link fail, so compile errors surface at this point.
        GL.LinkProgram(Prog)

        GL.GetProgram(Prog, GetProgramParameterName.LinkStatus, ProgramLinkStatus)

        GL.GetProgramInfoLog(Prog, errStr)

        Dim 実行中ログ As String = ""
        GL.GetShaderInfoLog(Prog, 実行中ログ)

        ' On a failed link, every collected stage log is printed, the program log is shown in a
        ' message box, and the program object is deleted before 0 is returned.
        If ProgramLinkStatus = 0 Then
            If tcs_error <> "" Then Debug.Print("!!!TCS " & tcs_error)
            If tes_error <> "" Then Debug.Print("!!!TES " & tes_error)
            If fs_err_msg <> "" Then Debug.Print("!!!FS " & fs_err_msg)
            If インフォログ <> "" Then Debug.Print("!!!VS " & インフォログ)
            MessageBox.Show("GPU不整合エラー" & vbCrLf & errStr & 実行中ログ)
            GL.DeleteProgram(Prog)
            Return 0
        End If

        ' GL reports a successful link as 1; the handle is logged with the given name and
        ' returned.
        If ProgramLinkStatus = 1 Then
            Debug.Print(シェーダー名 & " Compile & Link 成功  №=" & Prog)
            Return Prog

        End If


        ' Reached only when the link status is neither 0 nor 1.
        MessageBox.Show("shader コンパイルエラー" & vbCrLf & errStr)

        Return 0
    End Function

    ''' <summary>
    ''' Follows the same build sequence as MakeShader, with three differences. Tessellation stages
    ''' depend only on their own two sources and the geometry stage only on g_source, so
    ''' vertex-geometry-fragment programs work. The geometry compile log is collected, and the
    ''' vertex compile status is not queried.
    ''' </summary>
    Public Shared Function MakeShader2(ByVal Vert_source As String, ByVal Frag_source As String, ByVal tcs_source As String, ByVal tes_source As String, ByVal g_source As String, ByVal シェーダー名 As String) As Integer

        Dim ProgramLinkStatus As Integer

        Dim errStr As String = ""
        Dim SW_No_Tess As Boolean = False

        Dim tcs_error As String = ""
        Dim gs_error As String = ""
        Dim tes_error As String = ""
        Dim fs_error As String = ""
        ' Only the two tessellation sources decide SW_No_Tess here, so a geometry stage alone does
        ' not bring in TCS or TES objects.
        If tcs_source = "" AndAlso tes_source = "" Then SW_No_Tess = True

        Dim Vert As Integer = 0
        Vert = GL.CreateShader(ShaderType.VertexShader)

        Dim Frag As Integer = 0
        Frag = GL.CreateShader(ShaderType.FragmentShader)

        Dim tcs As Integer = 0
        Dim tes As Integer = 0

        If SW_No_Tess = False Then
            tcs = GL.CreateShader(ShaderType.TessControlShader)
            tes = GL.CreateShader(ShaderType.TessEvaluationShader)
        End If

        Dim gs As Integer = 0
        If g_source <> "" Then gs = GL.CreateShader(ShaderType.GeometryShader)


        ' The vertex compile status is not read; a failing vertex stage is reported only through
        ' the link result.
        GL.ShaderSource(Vert, Vert_source)
        GL.CompileShader(Vert)

        GL.ShaderSource(Frag, Frag_source)
        GL.CompileShader(Frag)

        Dim fs_status(2) As Integer
        GL.GetShader(Frag, ShaderParameter.InfoLogLength, fs_status(0))
        GL.GetShader(Frag, ShaderParameter.CompileStatus, fs_status(1))
        GL.GetShader(Frag, ShaderParameter.ShaderType, fs_status(2))

        If fs_status(1) <> 1 Then
            fs_error = GL.GetShaderInfoLog(Frag)

        End If

        If tcs_source <> "" Then
            GL.ShaderSource(tcs, tcs_source)
            GL.CompileShader(tcs)
            Dim tcs_status(2) As Integer
            GL.GetShader(tcs, ShaderParameter.InfoLogLength, tcs_status(0))
            GL.GetShader(tcs, ShaderParameter.CompileStatus, tcs_status(1))
            GL.GetShader(tcs, ShaderParameter.ShaderType, tcs_status(2))
            If tcs_status(1) <> 1 Then
                tcs_error = GL.GetShaderInfoLog(tcs)
            End If
        End If

        If tes_source <> "" Then
            GL.ShaderSource(tes, tes_source)
            GL.CompileShader(tes)
            Dim tes_status(2) As Integer
            GL.GetShader(tes, ShaderParameter.InfoLogLength, tes_status(0))
            GL.GetShader(tes, ShaderParameter.CompileStatus, tes_status(1))
            GL.GetShader(tes, ShaderParameter.ShaderType, tes_status(2))
            If tes_status(1) <> 1 Then
                tes_error = GL.GetShaderInfoLog(tes)
            End If
        End If


        ' The geometry compile log is kept on failure and printed after a failed link under the
        ' "!!!GS" prefix.
        If g_source <> "" Then
            GL.ShaderSource(gs, g_source)
            GL.CompileShader(gs)
            Dim gs_status(2) As Integer
            GL.GetShader(gs, ShaderParameter.InfoLogLength, gs_status(0))
            GL.GetShader(gs, ShaderParameter.CompileStatus, gs_status(1))
            GL.GetShader(gs, ShaderParameter.ShaderType, gs_status(2))
            If gs_status(1) <> 1 Then
                gs_error = GL.GetShaderInfoLog(gs)
            End If
        End If


        Dim Prog As Integer
        Prog = GL.CreateProgram()
        If Prog = 0 Then
            MessageBox.Show("GL.CreateProgramで0が返された")
            Return 0
        End If


        GL.AttachShader(Prog, Vert)
        GL.DeleteShader(Vert)
        GL.AttachShader(Prog, Frag)
        GL.DeleteShader(Frag)

        ' Attach-then-delete as in MakeShader; here the tessellation and geometry attachments are
        ' decided independently.
        If SW_No_Tess = False Then
            GL.AttachShader(Prog, tcs)
            GL.DeleteShader(tcs)
            GL.AttachShader(Prog, tes)
            GL.DeleteShader(tes)
        End If

        If g_source <> "" Then
            GL.AttachShader(Prog, gs)
            GL.DeleteShader(gs)
        End If
        GL.LinkProgram(Prog)

        GL.GetProgram(Prog, GetProgramParameterName.LinkStatus, ProgramLinkStatus)

        GL.GetProgramInfoLog(Prog, errStr)

        Dim infolog As String = ""
        GL.GetShaderInfoLog(Prog, infolog)

        ' On a failed link, the collected stage logs are printed; control then passes the success
        ' branch and reaches the message box with the program log, and 0 is returned.
        If ProgramLinkStatus = 0 Then
            If tcs_error <> "" Then Debug.Print("!!!TCS " & tcs_error)
            If tes_error <> "" Then Debug.Print("!!!TES " & tes_error)
            If gs_error <> "" Then Debug.Print("!!!GS " & gs_error)
            If fs_error <> "" Then Debug.Print("!!!FS " & fs_error)
        End If

        If ProgramLinkStatus = 1 Then
            Debug.Print(シェーダー名 & " Compile & Link 成功  №=" & Prog)


            Return Prog


        End If

        ' Reached whenever the link status is not 1, after any failure logs have been printed.
        MessageBox.Show("shader コンパイルエラー" & vbCrLf & errStr)

        Return 0
    End Function

End Class
