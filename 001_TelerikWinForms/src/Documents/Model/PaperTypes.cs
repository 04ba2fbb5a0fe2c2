namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Specifies the kind of paper to use for printing.
    /// </summary>
    public enum PaperTypes
    {
        /// <summary>
        /// Paper, A0 size.
        /// </summary>
        A0 = 1,

        /// <summary>
        /// Paper, A1 size.
        /// </summary>
        A1 = 2,

        /// <summary>
        /// Paper, A2 size.
        /// </summary>
        A2 = 3,

        /// <summary>
        /// Paper, A3 size.
        /// </summary>
        A3 = 4,

        /// <summary>
        /// Paper, A4 size.
        /// </summary>
        A4 = 5,

        /// <summary>
        /// Paper, A5 size.
        /// </summary>
        A5 = 6,

        /// <summary>
        /// Paper, RA0 size.
        /// </summary>
        RA0 = 7,

        /// <summary>
        /// Paper, RA1 size.
        /// </summary>
        RA1 = 8,

        /// <summary>
        /// Paper, RA2 size.
        /// </summary>
        RA2 = 9,

        /// <summary>
        /// Paper, RA3 size.
        /// </summary>
        RA3 = 10,

        /// <summary>
        /// Paper, RA4 size.
        /// </summary>
        RA4 = 11,

        /// <summary>
        /// Paper, RA5 size.
        /// </summary>
        RA5 = 12,

        /// <summary>
        /// Paper, B0 size.
        /// </summary>
        B0 = 13,

        /// <summary>
        /// Paper, B1 size.
        /// </summary>
        B1 = 14,

        /// <summary>
        /// Paper, B2 size.
        /// </summary>
        B2 = 15,

        /// <summary>
        /// Paper, B3 size.
        /// </summary>
        B3 = 16,

        /// <summary>
        /// Paper, B4 size.
        /// </summary>
        B4 = 17,

        /// <summary>
        /// Paper, B5 size.
        /// </summary>
        B5 = 18,

        /// <summary>
        /// Quarto paper.
        /// </summary>
        Quarto = 19,

        /// <summary>
        /// Foolscap paper.
        /// </summary>
        Foolscap = 20,

        /// <summary>
        /// Executive paper, 7.25 x 10.5 in.
        /// </summary>
        Executive = 21,

        /// <summary>
        /// Government Letter paper, 8 x 10.5 in.
        /// </summary>
        GovernmentLetter = 22,

        /// <summary>
        /// Letter paper, 8.5 x 11 in.
        /// </summary>
        Letter = 23,

        /// <summary>
        /// Legal paper, 8.5 x 14 in.
        /// </summary>
        Legal = 24,

        /// <summary>
        /// Ledger paper, 17 x 11 in.
        /// </summary>
        Ledger = 25,

        /// <summary>
        /// Tabloid paper, 11 x 17 in.
        /// </summary>
        Tabloid = 26,

        /// <summary>
        /// Post paper.
        /// </summary>
        Post = 27,

        /// <summary>
        /// Crown paper.
        /// </summary>
        Crown = 28,

        /// <summary>
        /// Large Post paper.
        /// </summary>
        LargePost = 29,

        /// <summary>
        /// Demy paper.
        /// </summary>
        Demy = 30,

        /// <summary>
        /// Medium paper.
        /// </summary>
        Medium = 31,

        /// <summary>
        /// Royal paper.
        /// </summary>
        Royal = 32,

        /// <summary>
        /// Elephant paper.
        /// </summary>
        Elephant = 33,

        /// <summary>
        /// Double Demy paper.
        /// </summary>
        DoubleDemy = 34,

        /// <summary>
        /// Quad Demy paper.
        /// </summary>
        QuadDemy = 35,

        /// <summary>
        /// Standard paper, 5.5 x 8.5 in.
        /// </summary>
        STMT = 36,

        /// <summary>
        /// Folio paper, 8.5 x 13 in.
        /// </summary>
        Folio = 37,

        /// <summary>
        /// Statement paper, 5.5 x 8.5 in.
        /// </summary>
        Statement = 38,

        /// <summary>
        /// Paper, 10 x 14 in.
        /// </summary>
        Size10x14 = 39,
    }
}
