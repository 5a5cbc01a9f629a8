pipeline {
    agent any
    stages {
        stage('Build') {
            steps {
                bat 'nuget restore TestApp.sln'
                bat 'msbuild TestApp.sln -p:Configuration=Debug'
            }
        }
        stage('Verification Tests') {
            steps {
                bat 'nunit3-console TestApp.Web.API.Tests\\bin\\Debug\\TestApp.Web.API.Tests.dll --where "cat == LoginTests || cat == NavigationTests" --result=Results\\Nunitverification-tests.xml'
            }
        }
    }
}
