/*
 * Callback sink for 3D model content: units, camera and model properties, then element data
 * between OnElementBegin and OnElementEnd. OnElementBegin, OnMaterial and OnGeometry return int
 * ids that the element property and OnElementGeometry calls take back as node, geometry and
 * material ids. IsCancelled lets the producer poll for cancellation.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry;
using Obmevan.ForgeEngine.Dwf.Types.Props;

namespace Obmevan.ForgeEngine.Dwf.Types.F3d
{
    public interface IContext
    {
        IClassFactory ClassFactory { get; }

        void OnStart(string unitName, double unitScale);
        bool IsCancelled();
        void OnCamera(CameraInfo cameraInfo);
        int OnModel(IList<IEntityProp> props);

        int OnElementBegin(IEntityInfo entityInfo);
        int OnMaterial(uint color, byte transparency);
        int OnGeometry(IGeometryBufferMesh mesh);
        int OnGeometry(IGeometryBufferLine lines);
        int OnGeometry(IGeometryBufferPoint points);
        void OnElementProperty(int nodeId, IEntityProp prop);
        void OnElementProperties(int nodeId, IList<IEntityProp> props);
        void OnElementGeometry(int nodeId, int geometryId, int materialId);

        void OnElementEnd();
        void OnFinish();
    }
}
