namespace GARSARIX.Contracts
{
    /// <summary>
    /// Anchor count and arrangement of a group; explicit values start new blocks, so stored numbers
    /// stay fixed when members are added inside a block.
    /// </summary>
    public enum AnchorGroupLayout
    {
        Anchor_0,
        Anchor_1,
        Anchor_2,
        Anchor_3,
        Anchor_4,
        Anchor_6,
        Anchor_8,
        Anchor_2_1 = 20,
        Anchor_3_1 = 30,
        Anchor_3_2,
        Anchor_3_2a,
        Anchor_4_2 = 40,
        Anchor_6_2 = 60,
        Anchor_6_3,
        Anchor_6_4,
        Anchor_6_4a,
        Anchor_8_3 = 80,
        Anchor_8_5,
        /// <summary>
        /// No group on a plate: the anchors stand without an anchor plate.
        /// </summary>
        None = -1
    }

}
