// Plain stand-in for the console SDK (Sce.PlayStation.Core), which can't be had off the device.
// This file: the SDK's math types, computed for real in OpenGL's convention (column vectors, M * v).
using System;

namespace Sce.PlayStation.Core
{
	/// <summary>
	/// Only division is defined here, while the SDK's Vector2 also has addition, subtraction,
	/// multiplication and length.
	/// </summary>
	public struct Vector2
	{
		public float X, Y;
		public Vector2(float x, float y) { X = x; Y = y; }
		public static Vector2 operator /(Vector2 v, float f) { return new Vector2(v.X / f, v.Y / f); }
	}

	/// <summary>
	/// Only addition is defined here, while the SDK's Vector3 also has subtraction, scaling, Dot,
	/// Cross and Normalize.
	/// </summary>
	public struct Vector3
	{
		public float X, Y, Z;
		public Vector3(float x, float y, float z) { X = x; Y = y; Z = z; }
		public static Vector3 operator +(Vector3 a, Vector3 b) { return new Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z); }
		internal static Vector3 Normalizar(float x, float y, float z)
		{
			float l = (float)Math.Sqrt(x * x + y * y + z * z);
			return new Vector3(x / l, y / l, z / l);
		}
	}

	public struct Vector4
	{
		public float X, Y, Z, W;
		public Vector4(float x, float y, float z, float w) { X = x; Y = y; Z = z; W = w; }
		public Vector3 Xyz { get { return new Vector3(X, Y, Z); } }
	}

	/// Mij is row i, column j; a point is transformed as M * (x, y, z, 1).
	public struct Matrix4
	{
		public float M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44;

		float this[int f, int c]
		{
			get
			{
				switch (f * 4 + c)
				{
					case 0: return M11; case 1: return M12; case 2: return M13; case 3: return M14;
					case 4: return M21; case 5: return M22; case 6: return M23; case 7: return M24;
					case 8: return M31; case 9: return M32; case 10: return M33; case 11: return M34;
					case 12: return M41; case 13: return M42; case 14: return M43; default: return M44;
				}
			}
			set
			{
				switch (f * 4 + c)
				{
					case 0: M11 = value; break; case 1: M12 = value; break; case 2: M13 = value; break; case 3: M14 = value; break;
					case 4: M21 = value; break; case 5: M22 = value; break; case 6: M23 = value; break; case 7: M24 = value; break;
					case 8: M31 = value; break; case 9: M32 = value; break; case 10: M33 = value; break; case 11: M34 = value; break;
					case 12: M41 = value; break; case 13: M42 = value; break; case 14: M43 = value; break; default: M44 = value; break;
				}
			}
		}

		public static Matrix4 Identity { get { return new Matrix4 { M11 = 1, M22 = 1, M33 = 1, M44 = 1 }; } }

		public static Matrix4 operator *(Matrix4 a, Matrix4 b)
		{
			var r = new Matrix4();
			for (int f = 0; f < 4; f++)
				for (int c = 0; c < 4; c++)
				{
					float s = 0;
					for (int k = 0; k < 4; k++)
						s += a[f, k] * b[k, c];
					r[f, c] = s;
				}
			return r;
		}

		public static Matrix4 Ortho(float left, float right, float bottom, float top, float near, float far)
		{
			var m = Identity;
			m.M11 = 2 / (right - left); m.M14 = -(right + left) / (right - left);
			m.M22 = 2 / (top - bottom); m.M24 = -(top + bottom) / (top - bottom);
			m.M33 = -2 / (far - near); m.M34 = -(far + near) / (far - near);
			return m;
		}

		public static Matrix4 Perspective(float fovy, float aspect, float near, float far)
		{
			float f = 1 / (float)Math.Tan(fovy / 2);
			return new Matrix4 {
				M11 = f / aspect, M22 = f,
				M33 = (far + near) / (near - far), M34 = 2 * far * near / (near - far),
				M43 = -1
			};
		}

		public static Matrix4 LookAt(Vector3 eye, Vector3 center, Vector3 up)
		{
			var f = Vector3.Normalizar(center.X - eye.X, center.Y - eye.Y, center.Z - eye.Z);
			var s = Vector3.Normalizar(f.Y * up.Z - f.Z * up.Y, f.Z * up.X - f.X * up.Z, f.X * up.Y - f.Y * up.X);
			var u = new Vector3(s.Y * f.Z - s.Z * f.Y, s.Z * f.X - s.X * f.Z, s.X * f.Y - s.Y * f.X);
			return new Matrix4 {
				M11 = s.X, M12 = s.Y, M13 = s.Z, M14 = -(s.X * eye.X + s.Y * eye.Y + s.Z * eye.Z),
				M21 = u.X, M22 = u.Y, M23 = u.Z, M24 = -(u.X * eye.X + u.Y * eye.Y + u.Z * eye.Z),
				M31 = -f.X, M32 = -f.Y, M33 = -f.Z, M34 = f.X * eye.X + f.Y * eye.Y + f.Z * eye.Z,
				M44 = 1
			};
		}

		public static Matrix4 Translation(float x, float y, float z)
		{
			var m = Identity;
			m.M14 = x; m.M24 = y; m.M34 = z;
			return m;
		}

		public static Matrix4 Translation(Vector3 v) { return Translation(v.X, v.Y, v.Z); }

		public static Matrix4 Scale(float x, float y, float z) { return new Matrix4 { M11 = x, M22 = y, M33 = z, M44 = 1 }; }

		public static Matrix4 RotationX(float a)
		{
			float c = (float)Math.Cos(a), s = (float)Math.Sin(a);
			var m = Identity;
			m.M22 = c; m.M23 = -s; m.M32 = s; m.M33 = c;
			return m;
		}

		public static Matrix4 RotationY(float a)
		{
			float c = (float)Math.Cos(a), s = (float)Math.Sin(a);
			var m = Identity;
			m.M11 = c; m.M13 = s; m.M31 = -s; m.M33 = c;
			return m;
		}

		public static Matrix4 RotationZ(float a)
		{
			float c = (float)Math.Cos(a), s = (float)Math.Sin(a);
			var m = Identity;
			m.M11 = c; m.M12 = -s; m.M21 = s; m.M22 = c;
			return m;
		}

		/// Rotation about Y, then X, then Z as written: RotationY(y) * RotationX(x) * RotationZ(z).
		public static Matrix4 RotationYxz(float x, float y, float z) { return RotationY(y) * RotationX(x) * RotationZ(z); }

		public static Matrix4 Transpose(Matrix4 m)
		{
			var r = new Matrix4();
			for (int f = 0; f < 4; f++)
				for (int c = 0; c < 4; c++)
					r[c, f] = m[f, c];
			return r;
		}

		/// Gauss-Jordan elimination with partial pivoting.
		public static Matrix4 Inverse(Matrix4 m)
		{
			var r = Identity;
			for (int c = 0; c < 4; c++)
			{
				int p = c;
				for (int f = c + 1; f < 4; f++)
					if (Math.Abs(m[f, c]) > Math.Abs(m[p, c])) p = f;
				for (int k = 0; k < 4; k++)
				{
					float t = m[c, k]; m[c, k] = m[p, k]; m[p, k] = t;
					t = r[c, k]; r[c, k] = r[p, k]; r[p, k] = t;
				}
				float d = m[c, c];
				for (int k = 0; k < 4; k++) { m[c, k] /= d; r[c, k] /= d; }
				for (int f = 0; f < 4; f++)
				{
					if (f == c) continue;
					float e = m[f, c];
					for (int k = 0; k < 4; k++) { m[f, k] -= e * m[c, k]; r[f, k] -= e * r[c, k]; }
				}
			}
			return r;
		}

		public void TransformPoint(ref Vector3 v, out Vector3 r)
		{
			r = new Vector3(M11 * v.X + M12 * v.Y + M13 * v.Z + M14,
			                M21 * v.X + M22 * v.Y + M23 * v.Z + M24,
			                M31 * v.X + M32 * v.Y + M33 * v.Z + M34);
		}
	}

	public struct Quaternion
	{
		public float X, Y, Z, W;
		public Quaternion(float x, float y, float z, float w) { X = x; Y = y; Z = z; W = w; }

		public static Quaternion FromMatrix4(Matrix4 m)
		{
			float t = m.M11 + m.M22 + m.M33;
			if (t > 0)
			{
				float s = (float)Math.Sqrt(t + 1) * 2;
				return new Quaternion((m.M32 - m.M23) / s, (m.M13 - m.M31) / s, (m.M21 - m.M12) / s, s / 4);
			}
			if (m.M11 > m.M22 && m.M11 > m.M33)
			{
				float s = (float)Math.Sqrt(1 + m.M11 - m.M22 - m.M33) * 2;
				return new Quaternion(s / 4, (m.M12 + m.M21) / s, (m.M13 + m.M31) / s, (m.M32 - m.M23) / s);
			}
			if (m.M22 > m.M33)
			{
				float s = (float)Math.Sqrt(1 + m.M22 - m.M11 - m.M33) * 2;
				return new Quaternion((m.M12 + m.M21) / s, s / 4, (m.M23 + m.M32) / s, (m.M13 - m.M31) / s);
			}
			float s3 = (float)Math.Sqrt(1 + m.M33 - m.M11 - m.M22) * 2;
			return new Quaternion((m.M13 + m.M31) / s3, (m.M23 + m.M32) / s3, s3 / 4, (m.M21 - m.M12) / s3);
		}

		/// Rotates v by this unit quaternion: q * v * conjugate(q).
		public void Transform(ref Vector3 v, out Vector3 r)
		{
			// t = 2 * (q.xyz x v); r = v + w * t + q.xyz x t
			float tx = 2 * (Y * v.Z - Z * v.Y), ty = 2 * (Z * v.X - X * v.Z), tz = 2 * (X * v.Y - Y * v.X);
			r = new Vector3(v.X + W * tx + (Y * tz - Z * ty),
			                v.Y + W * ty + (Z * tx - X * tz),
			                v.Z + W * tz + (X * ty - Y * tx));
		}
	}
}
