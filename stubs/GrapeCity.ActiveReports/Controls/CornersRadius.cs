// Stands in for ActiveReports' CornersRadius (report renderer stand-in): rounding of a shape's corners.
namespace GrapeCity.ActiveReports.Controls
{
    public struct CornersRadius
    {
        public CornersRadius(float? defaultRadius) : this(defaultRadius, null, null, null, null) { }

        public CornersRadius(float? defaultRadius, float? topLeft, float? topRight, float? bottomLeft, float? bottomRight)
        {
            Default = defaultRadius; TopLeft = topLeft; TopRight = topRight; BottomLeft = bottomLeft; BottomRight = bottomRight;
        }

        public static implicit operator CornersRadius(float radius) { return new CornersRadius(radius); }

        public float? Default { get; set; }
        public float? TopLeft { get; set; }
        public float? TopRight { get; set; }
        public float? BottomLeft { get; set; }
        public float? BottomRight { get; set; }
    }
}
