namespace Telerik.WinForms.Documents.Model
{
    public enum AnnotationMarkerDeleteBehavior
    {
        SkipAnnotationMarker,
        SelectAnnotationMarker,
        SelectAnnotation,
        RemoveAnnotation,
        PreserveAnnotation,
    }
}
