// Stand-in for Ab3d PowerToys' SphereMesh3D: a sphere triangle mesh of the given centre, radius
// and number of segments (around and from pole to pole).
using System;
using System.Windows.Media.Media3D;

namespace Ab3d.Meshes
{
	public class SphereMesh3D
	{
		public SphereMesh3D(Point3D centerPosition, double radius, int segments)
		{
			int around = Math.Max(3, segments);
			int down = Math.Max(2, segments);
			var mesh = new MeshGeometry3D();
			for (int i = 0; i <= down; i++)
			{
				double theta = Math.PI * i / down;
				for (int j = 0; j <= around; j++)
				{
					double phi = 2 * Math.PI * j / around;
					var normal = new Vector3D(Math.Sin(theta) * Math.Cos(phi), Math.Cos(theta), Math.Sin(theta) * Math.Sin(phi));
					mesh.Positions.Add(centerPosition + radius * normal);
					mesh.Normals.Add(normal);
					mesh.TextureCoordinates.Add(new System.Windows.Point((double)j / around, (double)i / down));
				}
			}
			for (int i = 0; i < down; i++)
			{
				for (int j = 0; j < around; j++)
				{
					int a = i * (around + 1) + j;
					int b = a + around + 1;
					mesh.TriangleIndices.Add(a);
					mesh.TriangleIndices.Add(a + 1);
					mesh.TriangleIndices.Add(b);
					mesh.TriangleIndices.Add(a + 1);
					mesh.TriangleIndices.Add(b + 1);
					mesh.TriangleIndices.Add(b);
				}
			}
			Geometry = mesh;
		}

		public MeshGeometry3D Geometry { get; }
	}
}
