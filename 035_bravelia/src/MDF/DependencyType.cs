/*
 * Holds one dependency as three file offsets, for a data group, a channel group and a channel, and
 * later resolves them to the actual blocks. The offsets are fixed at construction. Each block
 * property stays null until TryMapBlocks resolves it from a dictionary keyed by block offset.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace bravelia.MDF
{
    /// <summary>
    /// ExpandableObjectConverter lets property grids expand this object into its properties.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class DependencyType
    {
        #region Fields

        private readonly long linkDG;
        private readonly long linkCG;
        private readonly long linkCN;
        private IDGBLOCK dataGroup;
        private ICGBLOCK channelGroup;
        private ICNBLOCK channel;

        #endregion Fields

        #region Constructors

        public DependencyType(long linkDG, long linkCG, long linkCN)
        {
            this.linkDG = linkDG;
            this.linkCG = linkCG;
            this.linkCN = linkCN;
        }

        #endregion Constructors

        #region Properties

        public long LinkDG => this.linkDG;
        public long LinkCG => this.linkCG;
        public long LinkCN => this.linkCN;
        public IDGBLOCK DataGroup { get => this.dataGroup; private set => this.dataGroup = value; }
        public ICGBLOCK ChannelGroup { get => this.channelGroup; private set => this.channelGroup = value; }
        public ICNBLOCK Channel { get => this.channel; private set => this.channel = value; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Resolves DG, then CG, then CN, and stops at the first offset that is missing or points
        /// to a block of the wrong kind. Blocks resolved before that point stay assigned, so a
        /// false result can leave DataGroup set while ChannelGroup or Channel is still null.
        /// </summary>
        internal bool TryMapBlocks(IDictionary<long, IMDFBlock> blocks)
        {
            if (!blocks.TryGetValue(this.LinkDG, out IMDFBlock block) || !(block is IDGBLOCK))
                return false;
            this.DataGroup = (IDGBLOCK)block;

            if (!blocks.TryGetValue(this.LinkCG, out block) || !(block is ICGBLOCK))
                return false;
            this.ChannelGroup = (ICGBLOCK)block;

            if (!blocks.TryGetValue(this.LinkCN, out block) || !(block is ICNBLOCK))
                return false;
            this.Channel = (ICNBLOCK)block;

            return true;
        }

        #endregion Methods
    }
}
