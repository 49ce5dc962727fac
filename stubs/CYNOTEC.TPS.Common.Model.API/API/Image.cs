// Stands in for Image of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
using System;
using System.Collections.Generic;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class Image : ApiDataObject
    {
        public int XSize { get; set; }

        public int YSize { get; set; }

        public int ZSize { get; set; }

        public double XRes { get; set; }

        public double YRes { get; set; }

        public double ZRes { get; set; }

        public Series Series { get; set; }

        public DateTime? CreationDateTime { get; set; }

        /// <summary>
        /// DICOM position of the user origin, in mm.
        /// </summary>
        public VVector UserOrigin { get; set; }

        /// <summary>
        /// Voxel planes, each [y, x], as the caller gives them.
        /// </summary>
        public IList<int[,]> VoxelPlanes { get; set; }

        public void GetVoxels(int planeIndex, int[,] preallocatedBuffer)
        {
            Array.Copy(VoxelPlanes[planeIndex], preallocatedBuffer, preallocatedBuffer.Length);
        }

        /// <summary>
        /// Moves a DICOM position into the user coordinate system, whose origin is UserOrigin.
        /// </summary>
        public VVector DicomToUser(VVector dicom, PlanningItem planningItem)
        {
            return new VVector(dicom.x - UserOrigin.x, dicom.y - UserOrigin.y, dicom.z - UserOrigin.z);
        }
    }
}
