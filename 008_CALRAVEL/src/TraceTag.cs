using System.Threading.Tasks;

using ZabutLegacy.Adranon;
using ZabutLegacy.Batia;


/// <summary>
/// Please maintain list human creened and sorted.
/// Then IntApparent of each entry can be hashed to become the 'stable' ID.
/// </summary>
[TraceTags()]
[EnumDescAttribute("Tags in URTBB Driver Lib")]
internal enum TraceTag
{
    /// <summary>
    /// The description text is shown for the tag. The enum member name is separate.
    /// </summary>
    [TagDescAttribute("URTBB Driver")]
    URTBB_Driver,

    [TagDescAttribute("URTBB Task")]
    URTBB_Task,
}
