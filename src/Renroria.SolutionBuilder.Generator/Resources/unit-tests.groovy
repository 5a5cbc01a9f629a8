pipeline {
    agent any
    stages {
        stage('Build') {
            steps {
                bat 'nuget restore TestApp.sln'
                bat 'msbuild TestApp.sln -p:Configuration=Debug'
            }
        }
        stage('Unit Tests') {
            steps {
                bat 'nunit3-console TestApp.Web.API.Tests\\bin\\Debug\\TestApp.Web.API.Tests.dll --where "cat == PageTests || cat == ComponentTests || cat == MenuTests" --result=Results\\Nunitunit-tests.xml'
            }
        }
    }
}
