// Stand-in for the CAD host's managed API: the annotation entities and the paper-space viewport the ribbon feeds read
// (dimension, leader, tolerance frame, multileader, table, viewport): their style ids and the viewport's frozen layers.
using System.Collections;
using System.Collections.Generic;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    // Style data common to the entities drawn with a dimension style.
    public abstract partial class DimStyledEntity : Entity
    {
        private ObjectId m_dimStyle, m_dimtxsty;
        private double m_dimtxt = 2.5;

        public ObjectId DimensionStyle
        {
            get { return m_dimStyle; }
            set { m_dimStyle = value; }
        }

        public ObjectId Dimtxsty
        {
            get { return m_dimtxsty; }
            set { m_dimtxsty = value; }
        }

        // The entity's own copy of a dimension style's values.
        public DimStyleTableRecord DimstyleData
        {
            get
            {
                DimStyleTableRecord data = new DimStyleTableRecord();
                data.Dimtxsty = m_dimtxsty;
                data.Dimtxt = m_dimtxt;
                return data;
            }
            set
            {
                m_dimtxsty = value.Dimtxsty;
                m_dimtxt = value.Dimtxt;
            }
        }
    }

    public partial class Dimension : DimStyledEntity { }

    public partial class Leader : DimStyledEntity { }

    public partial class FeatureControlFrame : DimStyledEntity { }

    public partial class MLeader : Entity
    {
        private ObjectId m_style, m_textStyle;
        private MText m_text = new MText();

        public ObjectId MLeaderStyle
        {
            get { return m_style; }
            set { m_style = value; }
        }

        public ObjectId TextStyleId
        {
            get { return m_textStyle; }
            set { m_textStyle = value; }
        }

        public MText MLeaderText
        {
            get { return m_text; }
            set { m_text = value ?? new MText(); }
        }
    }

    public partial class Table : Entity
    {
        private ObjectId m_style;

        public ObjectId TableStyle
        {
            get { return m_style; }
            set { m_style = value; }
        }
    }

    // A paper-space viewport and the layers frozen in it.
    public partial class Viewport : Entity
    {
        private readonly List<ObjectId> m_frozen = new List<ObjectId>();

        public bool IsLayerFrozenInViewport(ObjectId layerId)
        {
            return m_frozen.Contains(layerId);
        }

        public void FreezeLayersInViewport(IEnumerator layerIds)
        {
            while (layerIds.MoveNext())
                if (!m_frozen.Contains((ObjectId)layerIds.Current))
                    m_frozen.Add((ObjectId)layerIds.Current);
        }

        public void ThawLayersInViewport(IEnumerator layerIds)
        {
            while (layerIds.MoveNext())
                m_frozen.Remove((ObjectId)layerIds.Current);
        }
    }
}
