using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Landenex
{
    /// <summary>
    /// Plain holder: setting CameraPosition or CameraLookAt does not rebuild CameraViewMatrix. Both
    /// matrices stay all zero, the default Matrix, until assigned, for example with
    /// Matrix.CreateLookAt and Matrix.CreatePerspectiveFieldOfView. The default position sits 60
    /// units up and 120 along +Z, facing the origin.
    /// </summary>
    public class Camera
    {
        //\! Vector for camera position
        private Vector3 cameraPosition = new Vector3(0.0f, 60.0f, 120.0f);

        /// <summary>
        /// Vector for where camera is looking
        /// </summary>
        private Vector3 cameraLookAt = new Vector3(0.0f, 0.0f, 0.0f);

        //\! Projection matrix for the camera
        private Matrix cameraProjectionMatrix;

        /// <summary>
        /// Camera View Matrix.  This is how the camera is transformed in the world.
        /// </summary>
        private Matrix cameraViewMatrix;

        /// <summary>
        /// Vector for camera position
        /// </summary>
        public Vector3 CameraPosition
        {
            get
            {
                return cameraPosition;
            }
            set
            {
                cameraPosition = value;
            }
        }

        /// <summary>
        /// Vector for where camera is looking
        /// </summary>
        public Vector3 CameraLookAt
        {
            get
            {
                return cameraLookAt;
            }
            set
            {
                cameraLookAt = value;
            }
        }

        /// <summary>
        /// Projection matrix for the camera
        /// </summary>
        public Matrix CameraProjectionMatrix
        {
            get
            {
                return cameraProjectionMatrix;
            }
            set
            {
                cameraProjectionMatrix = value;
            }
        }

        /// <summary>
        /// Camera View Matrix.  This is how the camera is transformed in the world.
        /// </summary>
        public Matrix CameraViewMatrix
        {
            get
            {
                return cameraViewMatrix;
            }
            set
            {
                cameraViewMatrix = value;
            }
        }
    }
}
