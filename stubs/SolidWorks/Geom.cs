// Stand-in for the CAD host's interop (math, features, sketches, bodies, faces, curves, surfaces).
// Written from the add-ins' callers, not from the vendor library. Units metres and radians. Kept plain:
// curves are polylines or circles, surfaces planes, cylinders, tori or tubes swept along a polyline.
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolidWorks.Interop.sldworks;

/// <summary>
/// Vector helpers on three-value arrays underlie a 16-value transform (rotation rows, translation,
/// scale) that frames reference planes and sketches, curves that are polylines measured by length
/// or circles measured by angle, and surfaces evaluated at (u, v). Faces, edges and bodies are
/// built on those curves and surfaces, and their areas, boxes and volumes come from a fan or grid
/// tessellation unless an area is set directly. The feature manager reads the document's current
/// selection to build planes and sweeps, and clears it once a feature is made. The sketch manager's
/// create methods add segments to the document's active sketch and give null when no sketch is
/// active.
/// </summary>
internal static class V
{
    public static double[] Arr(object o) => o == null ? null : ((Array)o).Cast<object>().Select(Convert.ToDouble).ToArray();
    public static double[] Add(double[] a, double[] b, double k = 1) => new[] { a[0] + k * b[0], a[1] + k * b[1], a[2] + k * b[2] };
    public static double[] Sub(double[] a, double[] b) => Add(a, b, -1);
    public static double[] Mul(double[] a, double k) => new[] { a[0] * k, a[1] * k, a[2] * k };
    public static double Dot(double[] a, double[] b) => a[0] * b[0] + a[1] * b[1] + a[2] * b[2];
    public static double[] Cross(double[] a, double[] b) => new[] { a[1] * b[2] - a[2] * b[1], a[2] * b[0] - a[0] * b[2], a[0] * b[1] - a[1] * b[0] };
    public static double Len(double[] a) => Math.Sqrt(Dot(a, a));
    public static double[] Unit(double[] a) { var l = Len(a); return l < 1e-15 ? new double[] { 0, 0, 1 } : Mul(a, 1 / l); }
    public static double[] Perp(double[] ax) => Unit(Cross(ax, Math.Abs(ax[0]) < 0.9 ? new double[] { 1, 0, 0 } : new double[] { 0, 1, 0 }));
    public static double[] P(double[] a, int i) => new[] { a[i], a[i + 1], a[i + 2] };
    /// <summary>The unit direction at angle t round the axis ax (0 at Perp(ax)).</summary>
    public static double[] Ring(double[] ax, double t) => Add(Mul(Perp(ax), Math.Cos(t)), Cross(ax, Perp(ax)), Math.Sin(t));
}

// ---- math ----
public class MathUtility
{
    public MathPoint CreatePoint(object ArrayDataIn) => new MathPoint(V.Arr(ArrayDataIn));
    public MathVector CreateVector(object ArrayDataIn) => new MathVector { ArrayData = V.Arr(ArrayDataIn) };
    public MathTransform CreateTransform(object ArrayDataIn) => new MathTransform(V.Arr(ArrayDataIn));

    public MathTransform CreateTransformRotateAxis(MathPoint PointObjIn, MathVector VectorObjIn, double Angle)
    {
        double[] a = V.Unit(VectorObjIn.ArrayData), c = PointObjIn.ArrayData;
        double co = Math.Cos(Angle), si = Math.Sin(Angle), k = 1 - co;
        // row-vector form: p' = p·R + t
        var r = new[] {
            co + k * a[0] * a[0], k * a[0] * a[1] + si * a[2], k * a[0] * a[2] - si * a[1],
            k * a[1] * a[0] - si * a[2], co + k * a[1] * a[1], k * a[1] * a[2] + si * a[0],
            k * a[2] * a[0] + si * a[1], k * a[2] * a[1] - si * a[0], co + k * a[2] * a[2] };
        var d = new double[16];
        r.CopyTo(d, 0);
        var cr = new MathTransform(d).Apply(c, false);
        for (int i = 0; i < 3; i++) d[9 + i] = c[i] - cr[i];
        d[12] = 1;
        return new MathTransform(d);
    }
}

public class MathPoint
{
    public MathPoint(double[] xyz) { ArrayData = xyz ?? new double[3]; }
    public double[] ArrayData { get; set; }
    public MathPoint MultiplyTransform(MathTransform Transform) => new MathPoint(Transform.Apply(ArrayData, true));
}

public class MathVector
{
    public double[] ArrayData { get; set; }
}

/// <summary>16 values: 0–8 rotation (rows), 9–11 translation, 12 scale; p' = scale·(p·R) + t. Nothing = identity.</summary>
public class MathTransform
{
    public MathTransform(double[] data)
    {
        ArrayData = data != null && data.Length >= 13 ? data.ToArray() : new double[] { 1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0 };
        if (ArrayData[12] == 0) ArrayData[12] = 1;
    }
    public double[] ArrayData { get; set; }

    internal double[] Apply(double[] p, bool point)
    {
        var d = ArrayData;
        var q = new double[3];
        for (int j = 0; j < 3; j++) q[j] = d[12] * (p[0] * d[j] + p[1] * d[3 + j] + p[2] * d[6 + j]) + (point ? d[9 + j] : 0);
        return q;
    }

    public MathTransform Inverse()
    {
        var d = ArrayData;
        var r = new double[16];
        for (int i = 0; i < 3; i++) for (int j = 0; j < 3; j++) r[3 * i + j] = d[3 * j + i];
        r[12] = 1 / d[12];
        for (int j = 0; j < 3; j++) r[9 + j] = -r[12] * (d[9] * d[3 * j] + d[10] * d[3 * j + 1] + d[11] * d[3 * j + 2]);
        return new MathTransform(r);
    }

    /// <summary>A frame: origin and the x, y, z axes (rows) of a plane's sketch space.</summary>
    public static MathTransform Frame(double[] origin, double[] x, double[] z)
    {
        x = V.Unit(x); z = V.Unit(z);
        var y = V.Cross(z, x);
        return new MathTransform(x.Concat(y).Concat(z).Concat(origin).Concat(new double[] { 1, 0, 0, 0 }).ToArray());
    }
}

// ---- features ----
public class Feature
{
    internal readonly ModelDoc2 Doc;
    internal System.Collections.IList Owner;
    public List<Feature> Subs = new List<Feature>();
    public List<Face2> Faces = new List<Face2>();
    public string Type;
    public CoordinateSystemFeatureData Definition;
    public Feature(ModelDoc2 doc, string name, string type) { Doc = doc; Name = name; Type = type; }

    public string Name { get; set; }
    public object GetSpecificFeature2() => this;
    public bool Select2(bool Append, int Mark) { Doc.CurSel.Add(this, Append, Mark); return true; }
    public object GetFaces() => Faces.Count == 0 ? null : Faces.Cast<object>().ToArray();
    /// <summary>
    /// Both arguments are ignored and the document's one set of values comes back, whereas
    /// SolidWorks returns the values for the configurations that Config and ConfigNames pick.
    /// </summary>
    public object GetMaterialPropertyValues2(int Config, object ConfigNames) => Doc.MaterialPropertyValues;
    public object GetDefinition() => Definition;
    public string GetTypeName() => Type;
    public Feature GetFirstSubFeature() => Subs.FirstOrDefault();
    public Feature GetNextSubFeature() => GetNextFeature();
    public Feature GetNextFeature()
    {
        var l = Owner ?? Doc.Features;
        int i = l.IndexOf(this);
        return i >= 0 && i + 1 < l.Count ? (Feature)l[i + 1] : null;
    }
}

public class CoordinateSystemFeatureData
{
    public MathTransform Transform { get; set; } = new MathTransform(null);
}

public class RefPlane : Feature
{
    /// <summary>Sketch space → model space.</summary>
    public MathTransform Frame;
    public RefPlane(ModelDoc2 doc, MathTransform frame) : base(doc, "Plane", "RefPlane") { Frame = frame; }
    internal static MathTransform Std(string n) => n == "Top" ? MathTransform.Frame(new double[3], new double[] { 1, 0, 0 }, new double[] { 0, 1, 0 })
        : n == "Right" ? MathTransform.Frame(new double[3], new double[] { 0, 0, -1 }, new double[] { 1, 0, 0 }) : new MathTransform(null);
}

public class FeatureManager
{
    readonly ModelDoc2 doc;
    internal FeatureManager(ModelDoc2 doc) { this.doc = doc; }

    /// <summary>On the selection: a plane through the selected point normal to the selected segment (2),
    /// the selected plane turned about the selected line by the angle (16, 256 flips), or a copy of the plane.</summary>
    public RefPlane InsertRefPlane(int c1, double v1, int c2, double v2, int c3, double v3)
    {
        var sel = doc.CurSel.Objects.ToList();
        var plane = sel.OfType<RefPlane>().FirstOrDefault();
        var seg = sel.OfType<SketchSegment>().FirstOrDefault();
        var pt = sel.OfType<SketchPoint>().FirstOrDefault();
        MathTransform f;
        if ((c1 & 16) != 0 && plane != null && seg != null)
        {
            var c = seg.GetCurve(); var m = seg.GetSketch().ModelToSketchTransform.Inverse(); // the line's ends in model space
            var a = m.Apply(c.Eval(c.T0), true); var b = m.Apply(c.Eval(c.T1), true);
            double ang = (c1 & 256) != 0 ? -v1 : v1;
            var rot = new MathUtility().CreateTransformRotateAxis(new MathPoint(a), new MathVector { ArrayData = V.Sub(b, a) }, ang);
            var d = plane.Frame.ArrayData;
            f = MathTransform.Frame(rot.Apply(V.P(d, 9), true), rot.Apply(V.P(d, 0), false), rot.Apply(V.P(d, 6), false));
        }
        else if (seg != null && pt != null)
        {
            var c = seg.GetCurve();
            var p = new[] { pt.X, pt.Y, pt.Z };
            var t = c.Evaluate2(c.GetClosestPointOn(p[0], p[1], p[2])[3], 1);
            var n = V.P(t, 3);
            f = MathTransform.Frame(p, V.Perp(n), n);
        }
        else f = plane?.Frame ?? new MathTransform(null);
        var r = new RefPlane(doc.T, f) { Name = "Plane" + (doc.T.Features.OfType<RefPlane>().Count() - 2) };
        doc.T.Features.Add(r);
        doc.CurSel.Clear();
        return r;
    }

    /// <summary>Sweeps the circle of the profile sketch (mark 1) along the path sketch (mark 4): a tube side face and
    /// two circular caps, areas from the radius and path length.</summary>
    public Feature InsertProtrusionSwept3(params object[] Options)
    {
        var sel = doc.CurSel;
        Sketch Marked(int m) { for (int i = 1; i <= sel.GetSelectedObjectCount2(m); i++) { var o = sel.GetSelectedObject6(i, m); if (o is Sketch s) return s; if (o is SketchSegment g) return g.GetSketch(); } return null; }
        var profile = Marked(1); var path = Marked(4);
        var arc = profile?.Segments.OfType<SketchArc>().FirstOrDefault();
        if (arc == null || path == null || path.Segments.Count == 0) return null;
        double r = arc.Radius, len = path.Segments.Sum(s => s.GetLength());
        var f = new Feature(doc.T, "Sweep" + (doc.T.Features.Count(x => x.Type == "Sweep") + 1), "Sweep");
        var pts = path.Segments.SelectMany(g => { var c = g.GetCurve(); return Enumerable.Range(0, 33).Select(i => c.Eval(c.T0 + (c.T1 - c.T0) * i / 32)); }).ToArray();
        var side = Face2.OnSurface(Surface.Sweep(pts, r), 0, 2 * Math.PI, 0, Curve.Poly(pts).T1);
        side.Feature = f; side.Area = 2 * Math.PI * r * len; side.Doc = doc.T;
        f.Faces.Add(side);
        foreach (var c in new[] { path.Segments.First().GetCurve(), path.Segments.Last().GetCurve() })
        {
            var e = c.Evaluate2(f.Faces.Count == 1 ? c.T0 : c.T1, 1);
            var cap = new Face2 { Feature = f, Area = Math.PI * r * r, Surface = Surface.Plane(V.P(e, 0), V.P(e, 3)), Doc = doc.T };
            cap.Edges.Add(new Edge(Curve.Circle(V.P(e, 0), V.P(e, 3), r)));
            f.Faces.Add(cap);
        }
        doc.T.Features.Add(f);
        sel.Clear();
        return f;
    }
}

// ---- topology ----
public class Entity
{
    internal ModelDoc2 Doc;
    public Component2 Comp; // the component it was picked through
    public bool Select4(bool Append, SelectData Data)
    {
        var d = Doc?.App?.ActiveDoc ?? Doc;
        if (d == null) return false;
        d.SelectionManager.Add(this, Append, Data?.Mark ?? 0);
        return true;
    }
    public object GetComponent() => Comp;
}

public class Vertex : Entity
{
    readonly double[] p;
    public Vertex(double[] p) { this.p = p; }
    public double[] GetPoint() => p.ToArray();
}

public class Edge : Entity
{
    readonly Curve curve;
    public Edge(Curve c) { curve = c; }
    public Curve GetCurve() => curve;
    public Vertex GetStartVertex() => new Vertex(curve.Eval(curve.T0)) { Doc = Doc, Comp = Comp };
    public Vertex GetEndVertex() => new Vertex(curve.Eval(curve.T1)) { Doc = Doc, Comp = Comp };
}

public class CoEdge
{
    readonly Edge edge;
    internal CoEdge(Edge e) { edge = e; }
    /// <summary>0–2 start point, 3–5 end point, 6–7 parameter range.</summary>
    public double[] GetCurveParams() { var c = edge.GetCurve(); return c.Eval(c.T0).Concat(c.Eval(c.T1)).Concat(new[] { c.T0, c.T1 }).ToArray(); }
}

public class Loop2
{
    readonly Edge edge;
    internal Loop2(Edge e) { edge = e; }
    public CoEdge GetFirstCoEdge() => new CoEdge(edge);
}

public class Face2 : Entity
{
    public Surface Surface;
    public double[] UV = { 0, 1, 0, 1 };
    public double[] Polygon; // planar polygon corners x, y, z …
    public List<Edge> Edges = new List<Edge>();
    public Feature Feature;
    public double? Area; // when known without tessellating (sweeps)

    /// <summary>Host side: a face on a surface within u0..u1, v0..v1; a bounded (not full-turn) direction gives iso edges at its ends.</summary>
    public static Face2 OnSurface(Surface s, double u0, double u1, double v0, double v1)
    {
        var f = new Face2 { Surface = s, UV = new[] { u0, u1, v0, v1 } };
        if (s.Kind != "plane")
        {
            if (Math.Abs(u1 - u0 - 2 * Math.PI) > 1e-9) foreach (var u in new[] { u0, u1 }) { double x = u; f.Edges.Add(new Edge(s.MakeIsoCurve2(false, ref x))); }
            if (Math.Abs(v1 - v0 - 2 * Math.PI) > 1e-9) foreach (var v in new[] { v0, v1 }) { double x = v; f.Edges.Add(new Edge(s.MakeIsoCurve2(true, ref x))); }
        }
        return f;
    }

    /// <summary>Host side: a planar face with these corners.</summary>
    public static Face2 Planar(params double[] xyz)
    {
        var f = new Face2 { Polygon = xyz };
        var n = V.Unit(Enumerable.Range(1, xyz.Length / 3 - 2).Select(i => V.Cross(V.Sub(V.P(xyz, 3 * i), V.P(xyz, 0)), V.Sub(V.P(xyz, 3 * i + 3), V.P(xyz, 0)))).Aggregate((a, b) => V.Add(a, b)));
        f.Surface = Surface.Plane(V.P(xyz, 0), n);
        for (int i = 0; i < xyz.Length / 3; i++) f.Edges.Add(new Edge(Curve.Line(V.P(xyz, 3 * i), V.P(xyz, (3 * i + 3) % xyz.Length))));
        return f;
    }

    public Surface GetSurface() => Surface;
    public object GetEdges() => Edges.Count == 0 ? null : Edges.Cast<object>().ToArray();
    /// <summary>
    /// Each edge becomes a loop of its own with a single coedge, whereas a SolidWorks face has one
    /// loop per closed boundary holding all of that boundary's coedges.
    /// </summary>
    public object GetLoops() => Edges.Count == 0 ? null : Edges.Select(e => (object)new Loop2(e)).ToArray();
    public double[] GetUVBounds() => UV.ToArray();
    public Feature GetFeature() => Feature ??= new Feature(Doc, "Body", "BaseBody"); // host-made faces: their body's feature
    public double GetArea() => Area ?? Tris().Select(t => V.Len(V.Cross(V.Sub(t[1], t[0]), V.Sub(t[2], t[0]))) / 2).Sum();
    /// <summary>
    /// A face on a plane surface with no corner points gives null here, and its GetArea gives 0,
    /// whereas SolidWorks tessellates every face; NoConversion is ignored.
    /// </summary>
    public object GetTessTriangles(bool NoConversion) { var t = Tris().SelectMany(x => x.SelectMany(p => p)).ToArray(); return t.Length == 0 ? null : t; }

    internal IEnumerable<double[][]> Tris()
    {
        if (Polygon != null)
        {
            for (int i = 1; i + 1 < Polygon.Length / 3; i++) yield return new[] { V.P(Polygon, 0), V.P(Polygon, 3 * i), V.P(Polygon, 3 * i + 3) };
            yield break;
        }
        if (Surface == null || Surface.Kind == "plane") yield break;
        const int nu = 24, nv = 8;
        double[] E(int i, int j) => Surface.Eval(UV[0] + (UV[1] - UV[0]) * i / nu, UV[2] + (UV[3] - UV[2]) * j / nv);
        for (int i = 0; i < nu; i++) for (int j = 0; j < nv; j++)
            {
                yield return new[] { E(i, j), E(i + 1, j), E(i + 1, j + 1) };
                yield return new[] { E(i, j), E(i + 1, j + 1), E(i, j + 1) };
            }
    }

    internal MathTransform Frame() => Surface?.Kind == "plane" ? MathTransform.Frame(V.P(Surface.P, 0), V.Perp(V.P(Surface.P, 3)), V.P(Surface.P, 3)) : null;

    internal string Save() => Polygon != null ? "P " + ModelDoc2.Nums(Polygon) : "S " + Surface?.Kind + " " + ModelDoc2.Nums(UV.Concat(Surface?.P ?? new double[0]));
    internal static Face2 Load(string s)
    {
        var a = s.Split(new[] { ' ' }, 3);
        if (a[0] == "P") return Planar(ModelDoc2.Nums(s.Substring(2)));
        var n = ModelDoc2.Nums(a[2]);
        return OnSurface(new Surface(a[1], n.Skip(4).ToArray()), n[0], n[1], n[2], n[3]);
    }
}

public class Body2
{
    public List<Face2> Faces = new List<Face2>();
    internal void Own(ModelDoc2 d) { foreach (var f in Faces) { f.Doc = d; foreach (var e in f.Edges) e.Doc = d; } }
    public object GetFaces() => Faces.Count == 0 ? null : Faces.Cast<object>().ToArray();

    /// <summary>xmin, ymin, zmin, xmax, ymax, zmax of the faces held.</summary>
    public double[] GetBodyBox()
    {
        var pts = Faces.SelectMany(f => f.Polygon != null ? Enumerable.Range(0, f.Polygon.Length / 3).Select(i => V.P(f.Polygon, 3 * i)) : f.Tris().SelectMany(t => t)).ToList();
        if (pts.Count == 0) return new double[6];
        return Enumerable.Range(0, 3).Select(k => pts.Min(p => p[k])).Concat(Enumerable.Range(0, 3).Select(k => pts.Max(p => p[k]))).ToArray();
    }

    internal double Volume() => Math.Abs(Faces.SelectMany(f => f.Tris()).Sum(t => V.Dot(t[0], V.Cross(t[1], t[2])))) / 6;

    public bool CreatePlanarTrimSurfaceDLL(object PointArray, object NormalArray)
    {
        var p = V.Arr(PointArray);
        if (p == null || p.Length < 9) return false;
        var f = Face2.Planar(p);
        if (Enumerable.Range(0, p.Length / 3).Any(i => Math.Abs(V.Dot(V.Sub(V.P(p, 3 * i), V.P(p, 0)), V.P(f.Surface.P, 3))) > 1e-8)) return false; // points off one plane
        Faces.Add(f);
        return true;
    }

    /// <summary>
    /// Gives back this same body with the planar faces added so far, whereas SolidWorks builds a
    /// separate body from the temporary surfaces.
    /// </summary>
    public Body2 CreateBodyFromSurfaces() => this;
    /// <summary>Stitching is not modelled: the surfaces made stay this one body, with no excess bodies.</summary>
    public object GetExcessBodyArray() => null;
}

public class Modeler { }

/// <summary>Kind plane (P: origin, normal), cylinder (origin, axis, radius), torus (centre, axis, major, minor radius),
/// sweep (radius, then the path's polyline points: a tube). Cylinder u = angle, v = distance along the axis; torus u = angle
/// about the axis, v = angle round the tube; sweep u = angle round the tube, v = distance along the path.</summary>
public class Surface
{
    public readonly string Kind;
    public readonly double[] P;
    public Surface(string kind, double[] p) { Kind = kind; P = p; }
    public static Surface Plane(double[] origin, double[] normal) => new Surface("plane", origin.Concat(V.Unit(normal)).ToArray());
    public static Surface Cylinder(double[] origin, double[] axis, double r) => new Surface("cylinder", origin.Concat(V.Unit(axis)).Concat(new[] { r }).ToArray());
    public static Surface Torus(double[] centre, double[] axis, double major, double minor) => new Surface("torus", centre.Concat(V.Unit(axis)).Concat(new[] { major, minor }).ToArray());
    public static Surface Sweep(double[][] path, double r) => new Surface("sweep", new[] { r }.Concat(path.SelectMany(p => p)).ToArray());
    internal Curve Path => Curve.Poly(Enumerable.Range(0, (P.Length - 1) / 3).Select(i => V.P(P, 1 + 3 * i)).ToArray());

    public bool IsPlane() => Kind == "plane";
    public bool IsCylinder() => Kind == "cylinder";
    public bool IsTorus() => Kind == "torus";
    public double[] CylinderParams => P.ToArray();
    public double[] TorusParams => P.ToArray();

    double[] O => V.P(P, 0);
    double[] A => V.P(P, 3);
    double[] E1 => V.Perp(A);
    double[] E2 => V.Cross(A, E1);
    double[] Dir(double t) => V.Ring(A, t);

    internal double[] Eval(double u, double v)
    {
        if (Kind == "plane") return V.Add(V.Add(O, E1, u), E2, v);
        if (Kind == "cylinder") return V.Add(V.Add(O, Dir(u), P[6]), A, v);
        if (Kind == "sweep") { var e = Path.Evaluate2(v, 1); return V.Add(V.P(e, 0), V.Ring(V.Unit(V.P(e, 3)), u), P[0]); }
        var d = Dir(u);
        return V.Add(V.Add(V.Add(O, d, P[6]), d, P[7] * Math.Cos(v)), A, P[7] * Math.Sin(v));
    }

    /// <summary>
    /// Both derivative counts are ignored and only the point's three values come back, whereas
    /// SolidWorks appends the requested derivatives and the surface normal after the point.
    /// </summary>
    public double[] Evaluate(double UParam, double VParam, int NumUDeriv, int NumVDeriv) => Eval(UParam, VParam);

    static double Pack(int a, int b) => BitConverter.Int64BitsToDouble(((long)b << 32) | (uint)a);
    /// <summary>0–3 u and v ranges; 4, 5 two Int32 packed in a Double each (13701 = periodic, 13700 = bounded).</summary>
    public double[] Parameterization()
    {
        int pu = Kind == "plane" ? 13700 : 13701, pv = Kind == "torus" ? 13701 : 13700;
        return new[] { 0, pu == 13701 ? 2 * Math.PI : 1, 0, pv == 13701 ? 2 * Math.PI : Kind == "sweep" ? Path.T1 : 1, Pack(pu, pv), Pack(pu, pv), 0, 0, 0, 0, 0 };
    }

    /// <summary>UorV False: the curve at u = value (varying v); True: at v = value (varying u).</summary>
    public Curve MakeIsoCurve2(bool UorV, ref double Value)
    {
        double x = Value;
        if (Kind == "plane") return UorV ? Curve.Line(Eval(-1, x), Eval(1, x)) : Curve.Line(Eval(x, -1), Eval(x, 1));
        if (Kind == "cylinder") return UorV ? Curve.Circle(V.Add(O, A, x), A, P[6]) : Curve.Line(Eval(x, 0), Eval(x, 1));
        if (Kind == "sweep") { var c = Path; var e = c.Evaluate2(x, 1); return UorV ? Curve.Circle(V.P(e, 0), V.P(e, 3), P[0], Eval(0, x)) : Curve.Poly(Enumerable.Range(0, 65).Select(i => Eval(x, c.T1 * i / 64)).ToArray()); }
        if (UorV) return Curve.Circle(V.Add(O, A, P[7] * Math.Sin(x)), A, P[6] + P[7] * Math.Cos(x));
        var d = Dir(x);
        return Curve.Circle(V.Add(O, d, P[6]), V.Cross(A, d), P[7]);
    }

    public Curve MakeIsoCurve(bool UorV, double Value) => MakeIsoCurve2(UorV, ref Value);
}

/// <summary>A polyline (parameter = distance along it) or a circle (parameter = angle).</summary>
public class Curve
{
    internal double[][] Pts;
    internal double[] C, Ax, E1;
    internal double R, T0, T1;

    public static Curve Line(double[] a, double[] b) => Poly(new[] { a, b });
    public static Curve Poly(double[][] pts) { var c = new Curve { Pts = pts }; c.T1 = c.Len(pts.Length - 1); return c; }
    public static Curve Circle(double[] c, double[] axis, double r, double[] start = null)
    {
        var ax = V.Unit(axis);
        var e1 = start == null ? V.Perp(ax) : V.Unit(V.Sub(start, c));
        return new Curve { C = c, Ax = ax, E1 = e1, R = r, T1 = 2 * Math.PI };
    }

    double Len(int k) { double s = 0; for (int i = 1; i <= k; i++) s += V.Len(V.Sub(Pts[i], Pts[i - 1])); return s; }

    internal double[] Eval(double t)
    {
        if (Pts == null) return V.Add(C, V.Add(V.Mul(E1, Math.Cos(t)), V.Cross(Ax, E1), Math.Sin(t)), R);
        for (int i = 1; i < Pts.Length; i++)
        {
            double a = Len(i - 1), b = Len(i);
            if (t <= b || i == Pts.Length - 1) return b - a < 1e-15 ? Pts[i] : V.Add(Pts[i - 1], V.Sub(Pts[i], Pts[i - 1]), (t - a) / (b - a));
        }
        return Pts[0];
    }

    public bool IsCircle() => Pts == null;
    public double[] CircleParams => Pts == null ? C.Concat(Ax).Concat(new[] { R }).ToArray() : null;

    public bool GetEndParams(out double Start, out double End, out bool IsClosed, out bool IsPeriodic)
    {
        Start = T0; End = T1;
        IsPeriodic = Pts == null; IsClosed = IsPeriodic && Math.Abs(T1 - T0 - 2 * Math.PI) < 1e-9;
        return true;
    }

    public double GetLength3(double StartParam, double EndParam) => Math.Abs(EndParam - StartParam) * (Pts == null ? R : 1);
    public double GetLength2(double StartParam, double EndParam) => GetLength3(StartParam, EndParam);

    /// <summary>0–2 point, then 3 values per derivative (numeric).</summary>
    public double[] Evaluate2(double Parameter, int NumDerivs)
    {
        const double h = 1e-6;
        double[] p = Eval(Parameter), a = Eval(Parameter - h), b = Eval(Parameter + h);
        var r = p.ToList();
        if (NumDerivs >= 1) r.AddRange(V.Mul(V.Sub(b, a), 0.5 / h));
        if (NumDerivs >= 2) r.AddRange(V.Mul(V.Add(V.Sub(b, p), V.Sub(a, p)), 1 / (h * h)));
        return r.ToArray();
    }

    public double[] Evaluate(double Parameter) => Evaluate2(Parameter, 1);

    /// <summary>0–2 the closest point, 3 its parameter.</summary>
    public double[] GetClosestPointOn(double X, double Y, double Z)
    {
        var q = new[] { X, Y, Z };
        double t;
        if (Pts == null)
        {
            var d = V.Sub(q, C);
            t = Math.Atan2(V.Dot(d, V.Cross(Ax, E1)), V.Dot(d, E1));
            if (t < T0 - 1e-9) t += 2 * Math.PI;
            t = Math.Min(Math.Max(t, T0), T1);
        }
        else
        {
            t = 0; double best = double.MaxValue;
            for (int i = 1; i < Pts.Length; i++)
            {
                var s = V.Sub(Pts[i], Pts[i - 1]); double l2 = V.Dot(s, s);
                double k = l2 < 1e-30 ? 0 : Math.Min(1, Math.Max(0, V.Dot(V.Sub(q, Pts[i - 1]), s) / l2));
                double dist = V.Len(V.Sub(q, V.Add(Pts[i - 1], s, k)));
                if (dist < best) { best = dist; t = Len(i - 1) + k * Math.Sqrt(l2); }
            }
        }
        return Eval(t).Concat(new[] { t }).ToArray();
    }

    public Curve CreateTrimmedCurve2(double X1, double Y1, double Z1, double X2, double Y2, double Z2)
    {
        var c = (Curve)MemberwiseClone();
        c.T0 = T0; c.T1 = T1;
        double a = GetClosestPointOn(X1, Y1, Z1)[3], b = GetClosestPointOn(X2, Y2, Z2)[3];
        c.T0 = Math.Min(a, b); c.T1 = Math.Max(a, b);
        if (Pts == null && c.T1 - c.T0 < 1e-12) c.T1 = c.T0 + 2 * Math.PI;
        return c;
    }

    /// <summary>A circle has its radius everywhere; a polyline has none.</summary>
    public bool FindMinimumRadius(object Range, ref int Count, ref object Radii, ref object Locations, ref object Params)
    {
        // Range is ignored and a circle reports its radius at its start parameter, whereas
        // SolidWorks searches only within the given range.
        Count = Pts == null ? 1 : 0;
        Radii = new[] { R }; Locations = Eval(T0); Params = new[] { T0 };
        return Count > 0;
    }
}

// ---- sketches ----
public class SketchPoint : Entity
{
    internal Sketch Sketch;
    public double X { get; set; }
    public double Y { get; set; }
    public double Z { get; set; }
    internal double[] P => new[] { X, Y, Z };
    internal static SketchPoint At(Sketch s, double[] p) => new SketchPoint { Sketch = s, Doc = s?.Doc, X = p[0], Y = p[1], Z = p[2] };
}

public abstract class SketchSegment : Entity
{
    internal Sketch Sketch;
    public List<string> Constraints = new List<string>();
    public bool ConstructionGeometry { get; set; }
    public new abstract int GetType();
    public Sketch GetSketch() => Sketch;
    public abstract Curve GetCurve();
    public double GetLength() { var c = GetCurve(); return c.GetLength3(c.T0, c.T1); }
    internal abstract IEnumerable<SketchPoint> Points { get; }
    internal string Save() => GetType() + " " + (ConstructionGeometry ? 1 : 0) + " " + ModelDoc2.Nums(Points.SelectMany(p => p.P).Concat(this is SketchArc a ? new double[] { a.Dir } : new double[0]));
}

public class SketchLine : SketchSegment
{
    internal SketchPoint A, B;
    public override int GetType() => 0;
    public SketchPoint GetStartPoint2() => A;
    public SketchPoint GetEndPoint2() => B;
    public override Curve GetCurve() => Curve.Line(A.P, B.P);
    internal override IEnumerable<SketchPoint> Points => new[] { A, B };
}

/// <summary>Centre C, start A, end B; Dir 1 counter-clockwise about the plane normal (z in a 2D sketch; in 3D the
/// normal of centre, start, end), -1 clockwise. Start = end gives a full circle.</summary>
public class SketchArc : SketchSegment
{
    internal SketchPoint C, A, B;
    internal int Dir = 1;
    public override int GetType() => 1;
    public SketchPoint GetStartPoint2() => A;
    public SketchPoint GetEndPoint2() => B;
    internal double Radius => V.Len(V.Sub(A.P, C.P));
    public override Curve GetCurve()
    {
        double[] a = V.Sub(A.P, C.P), b = V.Sub(B.P, C.P), n = V.Cross(a, b);
        if (V.Len(n) < 1e-12 * Radius * Radius || Sketch?.Is3D() == false) n = new double[] { 0, 0, 1 };
        if (Dir < 0) n = V.Mul(n, -1);
        var c = Curve.Circle(C.P, n, Radius, A.P);
        var t = c.GetClosestPointOn(B.P[0], B.P[1], B.P[2])[3];
        c.T1 = t < 1e-9 ? 2 * Math.PI : t;
        return c;
    }
    internal override IEnumerable<SketchPoint> Points => new[] { C, A, B };
}

public class SketchSpline : SketchSegment
{
    internal List<SketchPoint> Pts = new List<SketchPoint>();
    public override int GetType() => 3;
    public object GetPoints2() => Pts.Cast<object>().ToArray();
    public override Curve GetCurve() => Curve.Poly(Pts.Select(p => p.P).ToArray());
    internal override IEnumerable<SketchPoint> Points => Pts;
}

public class Sketch : Feature
{
    readonly bool is3D;
    public List<SketchSegment> Segments = new List<SketchSegment>();
    public List<SketchPoint> Points = new List<SketchPoint>();
    public Sketch(ModelDoc2 doc, bool is3D, MathTransform modelToSketch) : base(doc, "Sketch", is3D ? "3DProfileFeature" : "ProfileFeature")
    {
        this.is3D = is3D; ModelToSketchTransform = modelToSketch; RelationManager = new SketchRelationManager();
    }
    public bool Is3D() => is3D;
    public MathTransform ModelToSketchTransform { get; set; }
    public SketchRelationManager RelationManager { get; }
    public object GetSketchSegments() => Segments.Count == 0 ? null : Segments.Cast<object>().ToArray();

    internal T Add<T>(T g) where T : SketchSegment { g.Sketch = this; g.Doc = Doc; Segments.Add(g); return g; }
    internal SketchPoint Pt(double[] p) => SketchPoint.At(this, p);

    internal void Load(string s)
    {
        var n = ModelDoc2.Nums(s);
        var k = (int)n[0];
        var p = Enumerable.Range(0, (n.Length - 2) / 3).Select(i => Pt(V.P(n, 2 + 3 * i))).ToList();
        if (k == 0) Add(new SketchLine { A = p[0], B = p[1] });
        else if (k == 1) Add(new SketchArc { C = p[0], A = p[1], B = p[2], Dir = (int)n[n.Length - 1] });
        else if (k == 3) Add(new SketchSpline { Pts = p });
        if (k <= 3) Segments.Last().ConstructionGeometry = n[1] == 1;
        else Points.Add(p[0]);
    }
}

public class SketchRelationManager
{
    public List<KeyValuePair<int, object[]>> Relations = new List<KeyValuePair<int, object[]>>();
    public object AddRelation(object Entities, int RelationType)
    {
        Relations.Add(new KeyValuePair<int, object[]>(RelationType, ((Array)Entities).Cast<object>().ToArray()));
        return Relations.Count;
    }
}

public class SketchManager
{
    readonly ModelDoc2 doc;
    internal SketchManager(ModelDoc2 doc) { this.doc = doc; }
    Sketch S => doc.T.activeSketch;
    /// <summary>
    /// AddToDB and DisplayWhenAdded are stored but nothing reads them, so entities land exactly at
    /// the given coordinates either way; in SolidWorks AddToDB true writes them straight to the
    /// database without snapping to nearby geometry.
    /// </summary>
    public bool AddToDB { get; set; }
    public bool DisplayWhenAdded { get; set; } = true;

    public SketchSegment CreateLine(double X1, double Y1, double Z1, double X2, double Y2, double Z2) => S?.Add(new SketchLine { A = S.Pt(new[] { X1, Y1, Z1 }), B = S.Pt(new[] { X2, Y2, Z2 }) });
    public SketchSegment CreateCenterLine(double X1, double Y1, double Z1, double X2, double Y2, double Z2) { var l = CreateLine(X1, Y1, Z1, X2, Y2, Z2); if (l != null) l.ConstructionGeometry = true; return l; }
    public SketchSegment CreateArc(double XC, double YC, double Zc, double Xp1, double Yp1, double Zp1, double Xp2, double Yp2, double Zp2, int Direction)
        => S?.Add(new SketchArc { C = S.Pt(new[] { XC, YC, Zc }), A = S.Pt(new[] { Xp1, Yp1, Zp1 }), B = S.Pt(new[] { Xp2, Yp2, Zp2 }), Dir = Direction < 0 ? -1 : 1 });
    public SketchSegment CreateCircleByRadius(double XC, double YC, double Zc, double Radius)
    {
        var p = S?.Pt(new[] { XC + Radius, YC, Zc });
        return S?.Add(new SketchArc { C = S.Pt(new[] { XC, YC, Zc }), A = p, B = p });
    }
    public SketchSegment CreateSpline2(object PointData, bool SimulateNaturalEnds)
    {
        var d = V.Arr(PointData);
        if (S == null || d == null || d.Length < 6) return null;
        return S.Add(new SketchSpline { Pts = Enumerable.Range(0, d.Length / 3).Select(i => S.Pt(V.P(d, 3 * i))).ToList() });
    }
    public SketchPoint CreatePoint(double X, double Y, double Z)
    {
        if (S == null) return null;
        var p = S.Pt(new[] { X, Y, Z });
        S.Points.Add(p);
        return p;
    }
    public void InsertSketch(bool UpdateEditRebuild) => doc.T.ToggleSketch(false);
    public void Insert3DSketch(bool UpdateEditRebuild) => doc.T.ToggleSketch(true);

    /// <summary>The selected edges (or a selected face's edges) become sketch segments, in sketch space: full circles, else splines.</summary>
    public bool SketchUseEdge2(bool Chain)
    {
        // Chain is ignored, so only the selected edges or the selected faces' edges are converted,
        // whereas in SolidWorks true also takes the chain of edges tangent to them.
        if (S == null) return false;
        var m = S.ModelToSketchTransform;
        var edges = doc.CurSel.Objects.SelectMany(o => o is Edge e ? new[] { e } : o is Face2 f ? f.Edges.ToArray() : new Edge[0]).ToList();
        foreach (var c in edges.Select(e => e.GetCurve()))
            if (c.IsCircle() && c.T1 - c.T0 > 2 * Math.PI - 1e-9) { var a = S.Pt(m.Apply(c.Eval(c.T0), true)); S.Add(new SketchArc { C = S.Pt(m.Apply(c.C, true)), A = a, B = a }); }
            else S.Add(new SketchSpline { Pts = Enumerable.Range(0, 33).Select(i => S.Pt(m.Apply(c.Eval(c.T0 + (c.T1 - c.T0) * i / 32), true))).ToList() });
        return edges.Count > 0;
    }
}
